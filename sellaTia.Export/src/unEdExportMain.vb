Imports System.Xml
Imports sellaTia.TypeLib

Module unEdExportMain

    ''' <summary>
    ''' Set only by CreateInstanceOfUnEdService.
    ''' </summary>
    Friend unEdService As unEdServis
    ''' <summary>
    ''' The folder the export dialog starts in; the dialog sets it from the active directory.
    ''' </summary>
    Friend strApplicationPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    ''' <summary>
    ''' These defaults are replaced by LoadApplicationSettings from XML elements of the same name.
    ''' </summary>
    Friend DXF_TextWidthHeightRatio As Single = 0.6
    Friend DXF_TextOffsetInHeightPercent As Single = 20.0
    Friend DXF_CircleRadiusFromTextWidth As Single = 1.2
    Friend DXF_StandardTrueTypeFontName As String = "Arial"
    Friend DxfFilesWriting_UseGdal As Boolean = False
    ''' <summary>
    ''' MIKE URBAN cross-section type of river profiles: 4 or 7; any other value is set to 4 on use.
    ''' </summary>
    Friend MUSimpleXML_CrossSectionType As Integer = 4
    Friend MUSimpleXML_ShiftCrossSectionInvertToZero As Boolean = False
    Friend MUSimpleXML_CutCrossSectionBetweenLevees As Boolean = False

#Region "Creates new unEdService instance"

    ''' <summary>
    ''' Does nothing while unEdService is already set. The type is matched by simple name and the
    ''' first match wins. If none matches, unEdService stays Nothing.
    ''' </summary>
    Friend Sub CreateInstanceOfUnEdService()
        Try
            If IsNothing(unEdService) Then
                Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.Load("sellaTia")
                If assembly IsNot Nothing Then
                    Dim typesInAsm() As System.Type = assembly.GetTypes
                    For i As Integer = 0 To typesInAsm.Length - 1
                        If String.Equals(typesInAsm(i).Name, "unEdServis") Then
                            unEdService = CType(Activator.CreateInstance(typesInAsm(i)), unEdServis)
                            Exit For
                        End If
                    Next
                Else
                    MessageBox.Show("sellaTia.unEdServis not available", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            If unEdService Is Nothing Then
                MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            GlobalWriteError("unEdExportMain:CreateInstanceOfUnEdService", ex)
        End Try
    End Sub

#End Region

#Region "Language updating for form"

    ''' <summary>
    ''' Keys have the form "unEd.Export.&lt;form name&gt;.Text" and
    ''' "unEd.Export.&lt;form name&gt;.&lt;control name&gt;.Text". A text changes only when the
    ''' lookup returns something other than the key itself, so untranslated controls keep their
    ''' designer text. Containers are descended into, and ToolStrip items are translated too.
    ''' </summary>
    Friend Sub UpdateLanguageOfForm(ByRef frmForm As System.Windows.Forms.Form)
        UpdateTextOfItem(String.Format("unEd.Export.{0}.Text", frmForm.Name), frmForm)
        UpdateControl(frmForm.Name, frmForm)
    End Sub

    Private Sub UpdateControl(form_name As String, c As System.Windows.Forms.Control)
        For Each c1 As System.Windows.Forms.Control In c.Controls
            UpdateTextOfItem(String.Format("unEd.Export.{0}.{1}.Text", form_name, c1.Name), c1)
            If TypeOf c1 Is System.Windows.Forms.ToolStrip Then
                For Each tsi As System.Windows.Forms.ToolStripItem In CType(c1, System.Windows.Forms.ToolStrip).Items
                    UpdateTextOfItem(String.Format("unEd.Export.{0}.{1}.Text", form_name, tsi.Name), tsi)
                Next
            End If
            UpdateControl(form_name, c1)
        Next
    End Sub

    Private Sub UpdateTextOfItem(key As String, item As Object)
        Dim value As String = unEdService.GetLanguageCorrectTextOfItem(key)
        If Not String.Equals(value, key) Then item.Text = value
    End Sub

#End Region

#Region "Application setting"

    ''' <summary>
    ''' Reads unEdExport.xml from the application data folder. Each child of the root element sets
    ''' the module field of the same name from its "value" attribute. A missing file, an unknown
    ''' element or an empty value keeps the default.
    ''' </summary>
    Friend Sub LoadApplicationSettings()
        Try
            Dim appSettingFile As String = My.Computer.FileSystem.CombinePath(unEdService.GetDirectoryName_SpecialFolderApplicationData(), "unEdExport.xml")
            If My.Computer.FileSystem.FileExists(appSettingFile) Then
                Dim xmlApp As New XmlDocument
                xmlApp.Load(appSettingFile)
                For Each xmlNode As XmlNode In xmlApp.DocumentElement.ChildNodes
                    Dim det_value As String = String.Empty
                    If xmlNode.Attributes IsNot Nothing AndAlso xmlNode.Attributes("value") IsNot Nothing Then det_value = xmlNode.Attributes("value").Value
                    If det_value.Length > 0 Then
                        ' Decimal separators go through StringToNumber before CSng.
                        Select Case xmlNode.Name
                            Case "DXF_TextWidthHeightRatio" : DXF_TextWidthHeightRatio = CSng(StringToNumber(det_value))
                            Case "DXF_TextOffsetInHeightPercent" : DXF_TextOffsetInHeightPercent = CSng(StringToNumber(det_value))
                            Case "DXF_CircleRadiusFromTextWidth" : DXF_CircleRadiusFromTextWidth = CSng(StringToNumber(det_value))
                            Case "DXF_StandardTrueTypeFontName" : DXF_StandardTrueTypeFontName = det_value
                            Case "DxfFilesWriting_UseGdal" : DxfFilesWriting_UseGdal = CBool(det_value)
                            Case "MUSimpleXML_CrossSectionType" : MUSimpleXML_CrossSectionType = CInt(det_value)
                            Case "MUSimpleXML_ShiftCrossSectionInvertToZero" : MUSimpleXML_ShiftCrossSectionInvertToZero = CBool(det_value)
                            Case "MUSimpleXML_CutCrossSectionBetweenLevees" : MUSimpleXML_CutCrossSectionBetweenLevees = CBool(det_value)
                        End Select
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMain:LoadApplicationSettings", ex)
        End Try
    End Sub

#End Region

#Region "System dialogues"

    ''' <summary>
    ''' WhatType selects the filter: 1 MOUSE (*.und, *.hgf), 2 MIKE URBAN database (*.mdb), 3 precast
    ''' manholes (*.xml), 4 EPANET (*.inp), 5 MIKE URBAN Simple XML (*.xml), 6 SWMM (*.inp). Cancel
    ''' returns an empty string.
    ''' </summary>
    Friend Function ShowSaveFileDialogue(WhatType As Short) As String
        Dim selectedPath As String = String.Empty
        Try
            Dim dfsd As New System.Windows.Forms.SaveFileDialog
            With dfsd
                .Title = unEdService.GetLanguageCorrectTextOfItem("unEd.Export.save_title")
                .Filter = unEdService.GetLanguageCorrectTextOfItem(String.Format("unEd.Export.save_{0}_filter", WhatType))
                .FilterIndex = 1
                'try to use active project path
                strApplicationPath = unEdService.ActiveDirectory
                If strApplicationPath.Length < 1 Then strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                .InitialDirectory = strApplicationPath
            End With
            If dfsd.ShowDialog = Windows.Forms.DialogResult.OK Then
                selectedPath = dfsd.FileName
                strApplicationPath = My.Computer.FileSystem.GetFileInfo(selectedPath).DirectoryName
                unEdService.ActiveDirectory = strApplicationPath
            End If
            dfsd.Dispose()
        Catch ex As Exception
            GlobalWriteError("unEdExportMain:ShowSaveFileDialogue", ex)
        End Try
        Return selectedPath
    End Function

    ''' <summary>
    ''' Opens an existing file of the given type. Cancel returns an empty string.
    ''' </summary>
    Friend Function ShowOpenFileDialogue(WhatType As FileType) As String
        Dim selectedPath As String = String.Empty
        Try
            Dim dfsd As New System.Windows.Forms.OpenFileDialog
            With dfsd
                .Title = unEdService.GetLanguageCorrectTextOfItem("unEd.Export.open_title")
                If WhatType = FileType.MIKEURBAN Then .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Export.save_2_filter")
                .FilterIndex = 1
                .CheckFileExists = True
                strApplicationPath = unEdService.ActiveDirectory
                If strApplicationPath.Length < 1 Then strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                .InitialDirectory = strApplicationPath
            End With
            If dfsd.ShowDialog = Windows.Forms.DialogResult.OK Then
                selectedPath = dfsd.FileName
                strApplicationPath = My.Computer.FileSystem.GetFileInfo(selectedPath).DirectoryName
                unEdService.ActiveDirectory = strApplicationPath
            End If
            dfsd.Dispose()
        Catch ex As Exception
            GlobalWriteError("unEdExportMain:ShowOpenFileDialogue", ex)
        End Try
        Return selectedPath
    End Function

    ''' <summary>
    ''' The initial folder is the active directory if it exists, then Documents. Cancel returns an
    ''' empty string, so the caller keeps its path.
    ''' </summary>
    Friend Function ShowFolderBrowserDialog(strTitle As String) As String
        Dim selectedPath As String = String.Empty
        Try
            Dim dfsd As New System.Windows.Forms.FolderBrowserDialog
            dfsd.Description = strTitle
            dfsd.SelectedPath = unEdService.ActiveDirectory
            If Not My.Computer.FileSystem.DirectoryExists(dfsd.SelectedPath) Then dfsd.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            If dfsd.ShowDialog = Windows.Forms.DialogResult.OK Then
                selectedPath = dfsd.SelectedPath
                unEdService.ActiveDirectory = selectedPath
            End If
            dfsd.Dispose()
        Catch ex As Exception
            GlobalWriteError("unEdExportMain:ShowFolderBrowserDialog", ex)
        End Try
        Return selectedPath
    End Function

    ''' <summary>
    ''' Asks whether only the selected objects are saved: Yes gives True.
    ''' </summary>
    Friend Function SaveSelectionOnly() As Boolean
        Return MessageBox.Show(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_selected_only"), unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function

#End Region

#Region "Conversion Functions"

    ''' <summary>
    ''' Non-numeric values come back as ToString gives them. For numbers, the culture's decimal
    ''' separator becomes ".": with "," as separator, 12,5 becomes "12.5".
    ''' </summary>
    Friend Function GetSQLFormOfNumber(obj As Object) As String
        Dim strResult As String = String.Empty
        Try
            strResult = obj.ToString()
            If IsNumeric(obj) Then
                Dim strDecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                If strResult.Contains(strDecimalSeparator) Then strResult = strResult.Replace(strDecimalSeparator, ".")
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMain:GetSQLFormOfNumber", ex)
        End Try
        Return strResult
    End Function

    ''' <summary>
    ''' Returns text, not a number. Text that already parses without thousands separators (so "0,5"
    ''' under en-US is not 5) is returned unchanged. Otherwise ".", "," and "#" are replaced in turn
    ''' by the culture separator, stopping at the first form that parses.
    ''' </summary>
    Friend Function StringToNumber(strText As String) As String
        Try
            Dim strDecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Dim dblTest As Double = 0.0
            If Not Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, dblTest) Then
                For Each strSeparator As String In {".", ",", "#"}
                    strText = strText.Replace(strSeparator, strDecimalSeparator)
                    If Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, dblTest) Then Exit For
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMain:StringToNumber", ex)
        End Try
        Return strText
    End Function

    ''' <summary>
    ''' Drops the combining marks of the decomposed text, so "Šachta" becomes "Sachta".
    ''' </summary>
    Friend Function RemoveDiacritismFromText(input_text As String) As String
        Dim strBuilder As New System.Text.StringBuilder
        For Each ch As Char In input_text.Normalize(System.Text.NormalizationForm.FormD)
            If System.Globalization.CharUnicodeInfo.GetUnicodeCategory(ch) <> System.Globalization.UnicodeCategory.NonSpacingMark Then strBuilder.Append(ch)
        Next
        Return strBuilder.ToString.Normalize(System.Text.NormalizationForm.FormC)
    End Function

#End Region

#Region "Geometry Functions"

    Friend Function PointToPointDistance(p1 As unEdPoint, p2 As unEdPoint) As Double
        Return Math.Sqrt(Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2))
    End Function

    Friend Function LengthOfPolyline(arrPoints As List(Of unEdPoint)) As Double
        Dim length As Double = 0
        For i As Integer = 1 To arrPoints.Count - 1
            length += PointToPointDistance(arrPoints(i - 1), arrPoints(i))
        Next
        Return length
    End Function

    ''' <summary>
    ''' Signed area: positive for counterclockwise order with Y up. Example: (0,0), (10,0),
    ''' (10,10), (0,10) gives 100. Fewer than 3 points give 0.
    ''' </summary>
    Friend Function AreaOfPolygon(sPoints As List(Of unEdPoint)) As Double
        Dim area As Double = 0
        For i As Integer = 1 To sPoints.Count - 2
            area += (sPoints(i).X - sPoints(0).X) * (sPoints(i + 1).Y - sPoints(0).Y) - (sPoints(i + 1).X - sPoints(0).X) * (sPoints(i).Y - sPoints(0).Y)
        Next
        Return area / 2
    End Function

    ''' <summary>
    ''' Area-weighted centroid, taken relative to the first vertex against numerical error for large
    ''' coordinates. A polygon of zero area gives the plain vertex average. Z stays 0.
    ''' </summary>
    Friend Function CentroidOfPolygon(sPoints As List(Of unEdPoint)) As unEdPoint
        Dim Centroid As New unEdPoint(0, 0, 0)
        Try
            Dim area As Double = 0
            Dim cx As Double = 0
            Dim cy As Double = 0
            For i As Integer = 1 To sPoints.Count - 2
                Dim a As Double = (sPoints(i).X - sPoints(0).X) * (sPoints(i + 1).Y - sPoints(0).Y) - (sPoints(i + 1).X - sPoints(0).X) * (sPoints(i).Y - sPoints(0).Y)
                area += a
                cx += a * (sPoints(i).X + sPoints(i + 1).X - 2 * sPoints(0).X) / 3
                cy += a * (sPoints(i).Y + sPoints(i + 1).Y - 2 * sPoints(0).Y) / 3
            Next
            If area <> 0 Then
                Centroid.X = sPoints(0).X + cx / area
                Centroid.Y = sPoints(0).Y + cy / area
            Else
                For Each p As unEdPoint In sPoints
                    Centroid.X += p.X / sPoints.Count
                    Centroid.Y += p.Y / sPoints.Count
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMain:CentroidOfPolygon", ex)
        End Try
        Return Centroid
    End Function

    ''' <summary>
    ''' Direction from (x1,y1) to (x2,y2) in degrees counterclockwise from +X, within [0, 360).
    ''' Coincident points give 270.
    ''' </summary>
    Friend Function AngleOfLine_Smernice(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        If x1 = x2 Then Return If(y1 < y2, 90.0, 270.0)
        Dim angle As Double = Math.Atan2(y2 - y1, x2 - x1) * 180.0 / Math.PI
        If angle < 0 Then angle += 360.0
        Return angle
    End Function

    ''' <summary>
    ''' Angle at pb from ba to bc in degrees, 180 - heading(pa to pb) + heading(pb to pc), brought
    ''' into [0, 360]. A straight continuation gives 180; (0,0), (1,0), (1,1) gives 270.
    ''' </summary>
    Friend Function GetAngleBetweenThreePoints_Oriented(ByVal pa As unEdPoint, ByVal pb As unEdPoint, ByVal pc As unEdPoint) As Double
        Dim angle As Double = 180 - AngleOfLine_Smernice(pa.X, pa.Y, pb.X, pb.Y) + AngleOfLine_Smernice(pb.X, pb.Y, pc.X, pc.Y)
        If angle < 0 Then angle += 360
        If angle > 360 Then angle -= 360
        Return angle
    End Function

    ''' <summary>
    ''' distance is a percentage of the total length when IsDistanceRelativeAddressInPercents,
    ''' otherwise in length units. segment_index is set to the segment the point lies on. A distance
    ''' outside the polyline returns Nothing with segment_index 0.
    ''' </summary>
    Friend Function PointOnPolylineFromDistance(list_of_points As List(Of unEdPoint), distance As Double, ByRef segment_index As Integer, Optional IsDistanceRelativeAddressInPercents As Boolean = True) As unEdPoint
        Try
            If IsDistanceRelativeAddressInPercents Then distance *= LengthOfPolyline(list_of_points) / 100
            If distance >= 0 Then
                For i As Integer = 0 To list_of_points.Count - 2
                    Dim d As Double = PointToPointDistance(list_of_points(i), list_of_points(i + 1))
                    If distance <= d OrElse i = list_of_points.Count - 2 AndAlso distance - d < 0.01 Then
                        segment_index = i
                        Dim t As Double = If(d > 0, Math.Min(distance / d, 1.0), 0.0)
                        Return New unEdPoint(list_of_points(i).X + t * (list_of_points(i + 1).X - list_of_points(i).X),
                                             list_of_points(i).Y + t * (list_of_points(i + 1).Y - list_of_points(i).Y),
                                             list_of_points(i).Z + t * (list_of_points(i + 1).Z - list_of_points(i).Z))
                    End If
                    distance -= d
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMain:PointOnPolylineFromDistance", ex)
        End Try
        segment_index = 0
        Return Nothing
    End Function

#End Region

#Region "Error Handle Function"

    ''' <summary>
    ''' Never throws. While unEdService is Nothing, errors are dropped.
    ''' </summary>
    Friend Sub GlobalWriteError(ProcedureName As String, ex As Exception, Optional AddInfo As String = "")
        If unEdService IsNot Nothing Then unEdService.ReportError("sellaTia.Export", ProcedureName, ex, AddInfo)
    End Sub

#End Region

End Module

''' <summary>
''' File types of ShowOpenFileDialogue.
''' </summary>
Friend Enum FileType
    MIKEURBAN
End Enum

''' <summary>
''' WKB byte order marker: 1 is little endian (NDR).
''' </summary>
Friend Enum enumByteOrder As Byte
    littleEndian = 1
End Enum

''' <summary>
''' Kinds of relation tables in c_data (column typ), as the MIKE URBAN import writes them: 31
''' (geometry) comes in as 1, q = f(h) tables as 2, model curves and time courses as 3.
''' </summary>
Friend Class Datovy_model
    Friend Enum prTable
        profil = 1
        komparsni_data = 2
        casovy_rad = 3
        LookUp_3D = 4
        LookUp_nD = 5
    End Enum
End Class
