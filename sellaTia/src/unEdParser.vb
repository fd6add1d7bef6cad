' Turns a text expression into a cell value for one row of a unEd data table. ParseExpression
' first replaces each [column] token with that row's value. Numbers are rounded, and a value is
' mapped through a data relation where one applies. It then replaces geometry functions such as
' CoorX() or Length( with numbers taken from the row's feature. Last, it splits the text on & and
' either evaluates each part as a SpreadsheetGear formula or strips quotes from it, joining the
' parts. The error state is reset at the start of each ParseExpression call and set by the formula
' step, and exceptions in any step are logged through unEdMain.GlobalWriteError instead of being
' raised.
Imports System.Data

Imports SpreadsheetGear

Imports sellaTia.TypeLib

''' <summary>
''' Keeps no state between calls besides the error flag and its text, so one instance can parse many
''' rows in turn.
''' </summary>
Friend Class unEdParser
    'sem parser pro externi zdroj, 
    'kde se ze vstupniho retezce vyberou data, 
    'ktera se vlozi do bunky, pripadne nad ni provede 
    'matematicka funkce typu +-/* apod.
    'datovy zdroj v tomhle pripade muze byt pouze jeden 
    'a to datova tabulka unEd

    Private mError As Boolean
    ''' <summary>
    ''' Holds the localized message of the last formula failure; when several &amp;-parts fail the
    ''' later one overwrites the earlier, and a later part that succeeds does not clear it.
    ''' </summary>
    Private mErrorDesc As String

#Region "Public properties"

    Public ReadOnly Property IsError() As Boolean
        Get
            Return mError
        End Get
    End Property

    Public ReadOnly Property ErrorDescription() As String
        Get
            Return mErrorDesc
        End Get
    End Property

#End Region

#Region "Public functions"
    ''' <summary>
    ''' sColumnNames must be in the same order as the columns of colRow, because names are matched
    ''' to values by position. index selects the feature of sTableName that the geometry functions
    ''' read. Returns the joined result, or an empty string when nothing is left to evaluate; after
    ''' an exception, whatever was joined before it is returned.
    ''' </summary>
    Public Function ParseExpression(ByVal sExpression As String, ByVal sColumnNames() As String, ByVal colRow As DataRow, ByVal sTableName As String, index As Int32, Optional ByVal IsCalculExpression As Boolean = True) As String
        Dim strRetVal As String = String.Empty
        Try
            ' Reset on every call so IsError only reports failures of this expression, not of an
            ' earlier row.
            mError = False
            mErrorDesc = String.Empty

            ' Columns are resolved first, so the function step and the formula step only see
            ' literal values in place of the [name] tokens.
            sExpression = ReplaceColumnNamesByValues(sExpression, sColumnNames, colRow, sTableName)

            If sExpression IsNot String.Empty Then

                ' Runs after column replacement, so a function token that arrives through a column
                ' value is replaced as well.
                sExpression = ReplaceSpecFunctionsByValues(sExpression, sTableName, index)

                sExpression = sExpression.Trim

                If sExpression IsNot String.Empty Then
                    Dim sFormulas() As String
                    'vyhodnoceni jednotlivych sloupcu, kde je nutne vyhodnotit danou funkci v textu
                    sFormulas = sExpression.Split("&"c)

                    If IsCalculExpression Then
                        If sFormulas.Length > 0 Then
                            ' Each part is evaluated on its own, so a failing part still lets the
                            ' later parts run and contribute to the result.
                            For nColumn As Int32 = 0 To sFormulas.Length - 1
                                'hlavni vyhodnocovaci jadro - pres SpreadSheetGear
                                strRetVal &= Me.SpreadSheetGearCalculations(sFormulas(nColumn))

                            Next
                        Else
                            strRetVal = Me.SpreadSheetGearCalculations(sExpression)

                        End If
                    Else
                        'pro konstrukci tak odstranime uvozovky
                        ' - vyhodnoceni bude text
                        If sFormulas.Length > 0 Then
                            ' Example: "'Pipe ' & 12" splits into "'Pipe ' " and " 12"; trimming
                            ' gives "'Pipe '" and "12", quote removal gives "Pipe " and the result
                            ' is "Pipe 12".
                            For nColumn As Int32 = 0 To sFormulas.Length - 1
                                sFormulas(nColumn) = sFormulas(nColumn).Trim
                                ' Double and single quotes are removed anywhere in the part, not
                                ' only at its ends, and trimming happens before removal, so spaces
                                ' inside the quotes are kept.
                                If sFormulas(nColumn).Contains(ControlChars.Quote) OrElse sFormulas(nColumn).Contains("'") Then
                                    If sFormulas(nColumn).Contains(ControlChars.Quote) Then
                                        sFormulas(nColumn) = sFormulas(nColumn).Replace(ControlChars.Quote, String.Empty)
                                    End If
                                    If sFormulas(nColumn).Contains("'") Then
                                        sFormulas(nColumn) = sFormulas(nColumn).Replace("'", String.Empty)
                                    End If
                                End If
                                strRetVal &= sFormulas(nColumn)
                            Next
                        Else
                            If sExpression.Contains(ControlChars.Quote) OrElse sExpression.Contains("'") Then
                                If sExpression.Contains(ControlChars.Quote) Then
                                    sExpression = sExpression.Replace(ControlChars.Quote, String.Empty)
                                End If
                                If sExpression.Contains("'") Then
                                    sExpression = sExpression.Replace("'", String.Empty)
                                End If
                            End If
                            strRetVal = sExpression
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            ' The exception is logged and the text joined so far is returned; the error flag is
            ' not set here.
            Call unEdMain.GlobalWriteError("unEdParser:ParseExpression", ex, "", "unEd")
        End Try

        Return strRetVal
    End Function

    ''' <summary>
    ''' Replaces every [name] token whose name is in sColumnNames with the value of colRow at the
    ''' same index; tokens for other names are left as they are. After an exception the expression
    ''' is returned with the replacements made up to that point.
    ''' </summary>
    Private Function ReplaceColumnNamesByValues(ByVal sExpression As String, ByVal sColumnNames() As String, ByVal colRow As DataRow, ByVal sTableName As String) As String
        Try

            ' With no "[" or an empty name list the input is returned unchanged.
            If sExpression.Contains("[") AndAlso sColumnNames.Length > 0 Then
                Dim sColumnName As String = String.Empty
                Dim strValue As String = String.Empty
                Dim nColumn As Int32 = objDataRelations.Count - 1

                Dim dtRows() As DataRow = Nothing

                Dim objDR As structDataRelations

                For nColumn = 0 To sColumnNames.Length - 1
                    sColumnName = sColumnNames(nColumn)

                    If sExpression.Contains(String.Format("[{0}]", sColumnName)) Then
                        ' A database null is written as the literal NULL so the formula still has
                        ' a value in that place.
                        If Not colRow(nColumn).GetType Is GetType(DBNull) Then

                            If colRow(nColumn).GetType Is GetType(Single) OrElse colRow(nColumn).GetType Is GetType(Double) Then
                                ' Example: 2.718281828 is rounded to 2.71828; ToString uses the
                                ' current culture, so the decimal separator follows it.
                                strValue = Math.Round(Convert.ToDouble(colRow(nColumn)), 5).ToString

                                ' A "decimals" extended property on the column overrides the
                                ' default of 5, e.g. decimals = 2 turns 2.718281828 into 2.72.
                                If Not objTables(sTableName).DataTable.Columns(sColumnName) Is Nothing AndAlso Not objTables(sTableName).DataTable.Columns(sColumnName).ExtendedProperties Is Nothing AndAlso objTables(sTableName).DataTable.Columns(sColumnName).ExtendedProperties.ContainsKey("decimals") Then
                                    strValue = Math.Round(Convert.ToDouble(colRow(nColumn)), objTables(sTableName).DataTable.Columns(sColumnName).ExtendedProperties("decimals")).ToString
                                End If
                            Else
                                strValue = colRow(nColumn).ToString
                            End If

                            'tato podminka odchytava zmeny hodnot ve sloupcich, ktere maji mit navazany zdroj
                            'zde se to pouziva pro doplnovane listy, kdy je treba odchytavat zdrojova cisla se zkratkami domen
                            If objDataRelations.Count > 0 Then
                                ' A relation whose src_table is this table swaps the stored value
                                ' for the text shown for it in the related table.
                                objDR = GetDataRelation(sTableName, sColumnName)

                                If String.Equals(objDR.src_table, sTableName) Then

                                    If objTables(objDR.rel_table).DataTable.Columns(objDR.rel_column).DataType Is GetType(String) Then
                                        ' String columns are compared in quotes with apostrophes
                                        ' doubled, so a value like O'Neil becomes 'O''Neil' and
                                        ' the DataTable.Select filter stays valid.
                                        dtRows = objTables(objDR.rel_table).DataTable.Select(String.Format("{0}='{1}'", objDR.rel_column, strValue.Replace("'", "''")))
                                    Else
                                        ' Other column types are compared unquoted, using the
                                        ' already rounded, culture-formatted text of the value.
                                        dtRows = objTables(objDR.rel_table).DataTable.Select(objDR.rel_column & "=" & strValue)
                                    End If

                                    ' The first matching row supplies show_column; when no row
                                    ' matches, dtRows(0) throws, the exception is logged and the
                                    ' remaining tokens stay unreplaced.
                                    strValue = dtRows(0)(objDR.show_column).ToString
                                End If

                            End If

                            ' String.Replace swaps every occurrence of the token, so a column used
                            ' twice in the expression gets the same value in both places.
                            sExpression = sExpression.Replace(String.Format("[{0}]", sColumnName), strValue)
                        Else
                            strValue = "NULL"
                            sExpression = sExpression.Replace(String.Format("[{0}]", sColumnName), strValue)
                        End If
                    End If
                Next

            End If

        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdParser:ReplaceColumnNamesByValues", ex, "", "unEd")
        End Try

        Return sExpression
    End Function

    ''' <summary>
    ''' Scans for the first "[" and the first "]", replaces every occurrence of that token with the
    ''' row value (mapped through the first matching relation), and repeats until no "[" remains. It
    ''' sets the error state and returns an empty string when a "]" is missing or a name is not in
    ''' sColumnNames.
    ''' </summary>
    Private Function ReplaceColumnNamesByValues_old(ByVal sExpression As String, ByVal sColumnNames() As String, ByVal colRow As DataRow, ByVal sTableName As String) As String
        Try
            Dim nStartIdx As Int32 = 0
            Dim nEndIdx As Int32 = 0
            Dim sSegment As String

            Do
                nStartIdx = sExpression.IndexOf("[", 0)
                If nStartIdx > -1 Then
                    nEndIdx = sExpression.IndexOf("]", 0)

                    If nEndIdx < 0 Then
                        mError = True
                        mErrorDesc = UpdateLanguageOfItem("message.parser_err_field_not_defined_by_pair")
                        Return String.Empty
                    End If

                    ' The text between the brackets is the column name that is looked up in
                    ' sColumnNames.
                    sSegment = sExpression.Substring(nStartIdx + 1, nEndIdx - nStartIdx - 1)

                    If sColumnNames.Contains(sSegment) Then
                        Dim nIdx As Int32

                        For nIdx = 0 To sColumnNames.Length - 1
                            If String.Equals(sSegment, sColumnNames(nIdx)) Then
                                Dim strValue As String = colRow(nIdx).ToString

                                If objDataRelations.Count > 0 Then
                                    For i As Int32 = 0 To objDataRelations.Count - 1
                                        If String.Equals(objDataRelations(i).src_table, sTableName) AndAlso String.Equals(objDataRelations(i).src_column, sSegment) Then
                                            ' The related row is found by an unquoted equality
                                            ' filter and its show_column replaces the stored
                                            ' value.
                                            strValue = objTables(objDataRelations(i).rel_table).DataTable.Select(objDataRelations(i).rel_column & "=" & strValue)(0)(objDataRelations(i).show_column).ToString
                                            Exit For
                                        End If
                                    Next
                                End If

                                sSegment = "[" & sSegment & "]"
                                sExpression = sExpression.Replace(sSegment, strValue)
                                Exit For
                            End If
                        Next
                    Else
                        mError = True
                        mErrorDesc = String.Format(UpdateLanguageOfItem("message.parser_err_field_not_defined"), sSegment)
                        Return String.Empty
                    End If
                End If
            Loop While nStartIdx > -1

        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdParser:ReplaceColumnNamesByValues_old", ex, "", "unEd")
        End Try

        Return sExpression
    End Function

    ''' <summary>
    ''' 20180216 funkce, ktera vyhodnocuje ze vstupniho textu (console command text) specialni funkce, ktere lze dosadit pri konstrukci atributu
    ''' </summary>
    Private Function ReplaceSpecFunctionsByValues(ByVal sExpression As String, ByVal sTableName As String, ByVal index As Int32) As String
        Try
            Dim feat As IFeature = Nothing
            Dim toFeat As IFeature = Nothing

            Dim retValue As Double = 0


            ' Tokens ending in () are replaced everywhere with String.Replace. Tokens ending in (
            ' are replaced from the token to the first ")" after it, so any argument text is
            ' dropped and only the first occurrence is replaced. Example: "2*Length(x)+Length(y)"
            ' becomes "2*L+Length(y)", where L is the feature's length.
            Dim sNames() As String = {"CoorX()", "CoorY()", "CoorZ()", _
                                      "CoorXStart()", "CoorYStart()", "CoorZStart()", _
                                      "CoorXEnd()", "CoorYEnd()", "CoorZEnd()", _
                                      "CentroidX()", "CentroidY()", _
                                      "DistanceFromFeature(", "DistanceToFeature(", _
                                      "Length(", "SlopeAvrg(", "Perimeter(", "Area(", _
                                      "STYLE.TEXT()"}

            Dim idxStart As Int32 = 0
            Dim idxEnd As Int32 = 0
            Dim retVertIdx As Int32 = 0

            Dim fromPoint As unEdPoint = Nothing
            Dim toPoint As unEdPoint = Nothing

            'a mame tady tu custom funkci
            For idx01 As Int32 = 0 To sNames.Length - 1

                If sExpression.Contains(sNames(idx01)) Then

                    idxStart = sExpression.IndexOf(sNames(idx01))
                    If idxStart > -1 Then

                        idxEnd = 0

                        ' index must be a valid position in the table's Features whenever any
                        ' token is present; otherwise the exception is logged and the expression
                        ' is returned as it stands.
                        feat = objTables(sTableName).Features(index)

                        Select Case sNames(idx01)
                            ' The Start variants give the same value as the plain ones, both from
                            ' the first vertex; CStr formats the number with the current culture.
                            Case "CoorX()", "CoorXStart()"
                                idxEnd = sExpression.IndexOf(")", idxStart)
                                sExpression = sExpression.Replace(sNames(idx01), CStr(feat.GraphicObject.Vertexes(0).X))

                            Case "CoorY()", "CoorYStart()"
                                idxEnd = sExpression.IndexOf(")", idxStart)
                                sExpression = sExpression.Replace(sNames(idx01), CStr(feat.GraphicObject.Vertexes(0).Y))

                            Case "CoorZ()", "CoorZStart()"
                                idxEnd = sExpression.IndexOf(")", idxStart)
                                sExpression = sExpression.Replace(sNames(idx01), CStr(feat.GraphicObject.Vertexes(0).Z))

                            Case "CoorXEnd()"
                                idxEnd = sExpression.IndexOf(")", idxStart)
                                ' The last vertex is used, so for a one-vertex feature the End
                                ' values equal the Start values.
                                retVertIdx = feat.GraphicObject.Vertexes.Count - 1
                                sExpression = sExpression.Replace(sNames(idx01), CStr(feat.GraphicObject.Vertexes(retVertIdx).X))

                            Case "CoorYEnd()"
                                idxEnd = sExpression.IndexOf(")", idxStart)
                                retVertIdx = feat.GraphicObject.Vertexes.Count - 1
                                sExpression = sExpression.Replace(sNames(idx01), CStr(feat.GraphicObject.Vertexes(retVertIdx).Y))

                            Case "CoorZEnd()"
                                idxEnd = sExpression.IndexOf(")", idxStart)
                                retVertIdx = feat.GraphicObject.Vertexes.Count - 1
                                sExpression = sExpression.Replace(sNames(idx01), CStr(feat.GraphicObject.Vertexes(retVertIdx).Z))

                            Case "CentroidX()"
                                idxEnd = sExpression.IndexOf(")", idxStart)
                                sExpression = sExpression.Replace(sNames(idx01), CStr(unEdMath.GetCentroidOfGraphicObject(feat.GraphicObject).X))

                            Case "CentroidY()"
                                idxEnd = sExpression.IndexOf(")", idxStart)
                                sExpression = sExpression.Replace(sNames(idx01), CStr(unEdMath.GetCentroidOfGraphicObject(feat.GraphicObject).Y))

                            Case "DistanceFromFeature("
                                idxEnd = sExpression.IndexOf(")", idxStart)

                                ' -1 is the result when there is no from-connection, its table or
                                ' ID is empty, or the connected feature is not found.
                                retValue = -1

                                If Not feat.FromConnection Is Nothing AndAlso feat.FromConnection.FeatureTable.Length > 0 AndAlso feat.FromConnection.FeatureID.Length > 0 Then
                                    toFeat = objTables(feat.FromConnection.FeatureTable).Feature(feat.FromConnection.FeatureID)
                                    If toFeat IsNot Nothing Then

                                        ' The distance is measured from this feature's first
                                        ' vertex whatever its type.
                                        fromPoint = feat.GraphicObject.Vertexes(0)

                                        Select Case objTables(feat.FromConnection.FeatureTable).FeatureType
                                            Case enumFeatureType.Point, enumFeatureType.enumText
                                                toPoint = toFeat.GraphicObject.Vertexes(0)

                                            Case enumFeatureType.Edge
                                                ' An edge with a FeatureAddress other than -1 gives
                                                ' the point at that distance along the connected
                                                ' polyline; with -1 its centroid is used.
                                                If Not feat.FromConnection.FeatureAddress = -1 Then
                                                    toPoint = unEdMath.PointOnPolylineFromDistance(toFeat.GraphicObject.Vertexes, feat.FromConnection.FeatureAddress, retVertIdx, True)
                                                Else
                                                    toPoint = unEdMath.GetCentroidOfGraphicObject(toFeat.GraphicObject)
                                                End If

                                            Case enumFeatureType.Region
                                                toPoint = unEdMath.GetCentroidOfGraphicObject(toFeat.GraphicObject)

                                            ' Feature types not listed above measure to the origin
                                            ' (0,0).
                                            Case Else
                                                If toPoint Is Nothing Then
                                                    toPoint = New unEdPoint
                                                End If
                                                toPoint.X = 0
                                                toPoint.Y = 0

                                        End Select

                                        retValue = unEdMath.PointToPointDistance(fromPoint, toPoint, False)

                                    End If
                                End If

                                ' Example: "DistanceFromFeature(x)/2" with a distance of 12.5
                                ' becomes "12.5/2"; with no connection it becomes "-1/2".
                                sExpression = sExpression.Substring(0, idxStart) & retValue & sExpression.Substring(idxEnd + 1)

                            Case "DistanceToFeature("
                                idxEnd = sExpression.IndexOf(")", idxStart)

                                retValue = -1

                                If Not feat.ToConnection Is Nothing AndAlso feat.ToConnection.FeatureTable.Length > 0 AndAlso feat.ToConnection.FeatureID.Length > 0 Then
                                    toFeat = objTables(feat.ToConnection.FeatureTable).Feature(feat.ToConnection.FeatureID)
                                    If toFeat IsNot Nothing Then

                                        ' The start point depends on this table's type: the first
                                        ' vertex for point and text, the last vertex for an edge,
                                        ' the centroid for a region.
                                        Select Case objTables(sTableName).FeatureType
                                            Case enumFeatureType.Point, enumFeatureType.enumText
                                                fromPoint = feat.GraphicObject.Vertexes(0)

                                            Case enumFeatureType.Edge
                                                retVertIdx = feat.GraphicObject.Vertexes.Count - 1
                                                fromPoint = feat.GraphicObject.Vertexes(retVertIdx)

                                            Case enumFeatureType.Region
                                                fromPoint = unEdMath.GetCentroidOfGraphicObject(feat.GraphicObject)

                                            Case Else
                                                ' A new point, as fromPoint may still hold this
                                                ' feature's first vertex from DistanceFromFeature.
                                                fromPoint = New unEdPoint
                                                fromPoint.X = 0
                                                fromPoint.Y = 0

                                        End Select

                                        ' The end point on the connected feature is chosen by the
                                        ' same rules as in DistanceFromFeature.
                                        Select Case objTables(feat.ToConnection.FeatureTable).FeatureType
                                            Case enumFeatureType.Point, enumFeatureType.enumText
                                                toPoint = toFeat.GraphicObject.Vertexes(0)

                                            Case enumFeatureType.Edge
                                                If Not feat.ToConnection.FeatureAddress = -1 Then
                                                    toPoint = unEdMath.PointOnPolylineFromDistance(toFeat.GraphicObject.Vertexes, feat.ToConnection.FeatureAddress, retVertIdx, True)
                                                Else
                                                    toPoint = unEdMath.GetCentroidOfGraphicObject(toFeat.GraphicObject)
                                                End If

                                            Case enumFeatureType.Region
                                                toPoint = unEdMath.GetCentroidOfGraphicObject(toFeat.GraphicObject)

                                            Case Else
                                                ' A new point, as toPoint may still hold the
                                                ' connected feature's vertex from DistanceFromFeature.
                                                toPoint = New unEdPoint
                                                toPoint.X = 0
                                                toPoint.Y = 0

                                        End Select

                                        retValue = unEdMath.PointToPointDistance(fromPoint, toPoint, False)

                                    End If
                                End If

                                sExpression = sExpression.Substring(0, idxStart) & retValue & sExpression.Substring(idxEnd + 1)


                            Case "Length("
                                idxEnd = sExpression.IndexOf(")", idxStart)

                                ' The feature's polyline length replaces the call and its
                                ' argument.
                                sExpression = sExpression.Substring(0, idxStart) & unEdMath.LengthOfPolyline(feat.GraphicObject) & sExpression.Substring(idxEnd + 1)


                            Case "SlopeAvrg("
                                idxEnd = sExpression.IndexOf(")", idxStart)

                                sExpression = sExpression.Substring(0, idxStart) & unEdMath.SlopeOfPolyline(feat.GraphicObject.Vertexes) & sExpression.Substring(idxEnd + 1)


                            Case "Perimeter("
                                idxEnd = sExpression.IndexOf(")", idxStart)

                                ' The perimeter is computed with the same LengthOfPolyline call as
                                ' Length.
                                sExpression = sExpression.Substring(0, idxStart) & unEdMath.LengthOfPolyline(feat.GraphicObject) & sExpression.Substring(idxEnd + 1)


                            Case "Area("
                                idxEnd = sExpression.IndexOf(")", idxStart)

                                ' Abs makes the area non-negative whatever sign AreaOfPolygon
                                ' returns.
                                sExpression = sExpression.Substring(0, idxStart) & System.Math.Abs(unEdMath.AreaOfPolygon(feat.GraphicObject)) & sExpression.Substring(idxEnd + 1)


                            Case "STYLE.TEXT()"
                                idxEnd = sExpression.IndexOf(")", idxStart)

                                ' The feature's style must be an IGraphicObjectTextStyle; any
                                ' other style makes the cast throw, which is logged, leaving the
                                ' expression with the replacements made before it.
                                sExpression = sExpression.Replace(sNames(idx01), CType(feat.Style, IGraphicObjectTextStyle).Text)


                        End Select
                    End If
                End If

            Next

        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdParser:ReplaceSpecFunctionsByValues", ex, "", "unEd")
        End Try

        Return sExpression
    End Function

    ''' <summary>
    ''' Returns the evaluated value as text. On a null result or a SpreadsheetGear ValueError it
    ''' sets the error state and returns the formula text itself; it returns an empty string for
    ''' blank input or after an exception.
    ''' </summary>
    Private Function SpreadSheetGearCalculations(ByVal sExpression As String) As String
        Try
            sExpression = sExpression.Trim


            If sExpression.Length > 0 Then
                ' A new workbook is created for every part and uses the current culture, the same
                ' one the earlier ToString and CStr calls used to write numbers into the text.
                Dim objWB As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(System.Globalization.CultureInfo.CurrentCulture)
                Dim objResult As Object = objWB.Worksheets(0).EvaluateValue(sExpression)

                If objResult Is Nothing Then
                    mError = True
                    mErrorDesc = UpdateLanguageOfItem("message.parser_err_invalid_formula")
                    Return sExpression
                ElseIf TypeOf objResult Is SpreadsheetGear.ValueError Then
                    mError = True
                    Dim vr As ValueError = CType(objResult, SpreadsheetGear.ValueError)
                    ' The error value's text is upper-cased and inserted into the localized
                    ' message.
                    mErrorDesc = String.Format(UpdateLanguageOfItem("message.parser_err_value_error"), vr.ToString.ToUpper)
                    Return sExpression
                Else

                    Return objResult.ToString

                End If
            End If

        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdParser:SpreadSheetGearCalculations", ex, "", "unEd")
        End Try

        Return String.Empty
    End Function

#End Region

End Class
