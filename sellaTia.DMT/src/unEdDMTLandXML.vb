' Loads a TIN surface from a LandXML document into the shared point and triangle lists of
' sellaTiaDMTTin. LoadLandXmlFile checks the root element and registers the root's xmlns value
' under the prefix "ns". It then finds every Surface element and, when there is more than one,
' lets the user pick one from a list dialog. LoadSurface clears both lists and runs
' LoadSurfacePoints before LoadSurfaceFaces, because the points step builds the id-to-position
' dictionary that the faces step uses to turn point ids into list positions. Each method catches
' its own exceptions and passes them to GlobalWriteError, so a failure stops only the step it
' occurs in.
Imports System
Imports System.Xml
Imports System.Windows.Forms
Imports sellaTia.TypeLib
''' <summary>
''' Reads one TIN surface from a LandXML file into sellaTiaDMTTin.ListOfPoints and ListOfTriangles.
''' </summary>
Module unEdDMTLandXML


    ''' <summary>
    ''' Does nothing when the file is missing. The root check is an exact, case-sensitive comparison
    ''' with "LandXML"; any other root shows an error box and loads nothing. Errors from
    ''' XmlDocument.Load, such as malformed XML, end in the catch and go to GlobalWriteError.
    ''' </summary>
    Public Sub LoadLandXmlFile(strFileName As String)
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then

                Dim xmldoc = New XmlDocument()
                ' Let's do something simple create an XmlDocument object.
                ' This loads the xml from a file.
                xmldoc.Load(strFileName)

                Dim root = xmldoc.DocumentElement
                If (Not String.Equals(root.Name, "LandXML")) Then
                    MessageBox.Show("File: " & strFileName & vbCrLf & "is not a LandXML file!", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else

                    ' As we are feeling clever, we can use a namespace manager and aliases for the LXML namespaces, this saves a lot of code.
                    Dim nsm = New XmlNamespaceManager(xmldoc.NameTable)
                    ' Every XPath query in LoadSurface and its helpers uses this "ns" prefix, so
                    ' they match only elements in the namespace declared on the root.
                    nsm.AddNamespace("ns", GetElementAttributeValue(root, "xmlns"))

                    ' GetElementsByTagName matches the qualified name anywhere in the document and
                    ' ignores the namespace manager, so a prefixed element such as "lx:Surface" is
                    ' not found here.
                    Dim listOfSurfaces = xmldoc.GetElementsByTagName("Surface")
                    If listOfSurfaces.Count > 0 Then
                        Dim selectedIndex As Integer = 0
                        ' With exactly one surface no dialog is shown and index 0 is used.
                        If listOfSurfaces.Count > 1 Then
                            Dim listOfsurface_names As New List(Of String)
                            For i As Integer = 0 To listOfSurfaces.Count - 1
                                listOfsurface_names.Add(GetElementAttributeValue(listOfSurfaces.Item(i), "name"))
                            Next
                            Dim unEdDMTList1 As New unEdDMTList
                            unEdDMTList1.Text = unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.unEdDMTList.Text")
                            unEdDMTList1.ListByNames(listOfsurface_names)
                            unEdDMTList1.ShowDialog(unEdService.GetMainForm())
                            ' The dialog result is not checked; only the list selection decides.
                            ' With nothing selected, SelectedIndex is -1, and the range check
                            ' below then skips loading, leaving the current TIN untouched.
                            selectedIndex = unEdDMTList1.lstList.SelectedIndex
                            unEdDMTList1.Close()
                            unEdDMTList1.Dispose()
                        End If
                        If (selectedIndex >= 0) AndAlso (selectedIndex < listOfSurfaces.Count) Then
                            Call LoadSurface(listOfSurfaces.Item(selectedIndex), nsm)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDMTLandXML:LoadLandXmlFile", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only a Definition child whose surfType is exactly "TIN" is loaded; for any other surface
    ''' both lists keep their previous contents. Once the surface is a TIN, both lists are cleared,
    ''' so points or faces that fail to parse leave a partial or empty TIN in place of the old one.
    ''' </summary>
    Private Sub LoadSurface(root As XmlNode, nsm As XmlNamespaceManager)
        Try
            Dim definition = root.SelectSingleNode("ns:Definition", nsm)
            If (Not definition Is Nothing) Then
                If String.Equals(GetElementAttributeValue(definition, "surfType"), "TIN") Then
                    'LOAD POINTS
                    Dim dict_of_point_indexes As New Dictionary(Of Integer, Integer)
                    ' Clearing first makes list positions start at 0, which is what the dictionary
                    ' records for each point id.
                    sellaTiaDMTTin.ListOfPoints.Clear()
                    Call LoadSurfacePoints(definition, nsm, dict_of_point_indexes)

                    'LOAD FACES
                    sellaTiaDMTTin.ListOfTriangles.Clear()
                    ' Must run after the points step, since it reads the dictionary that step
                    ' filled.
                    Call LoadSurfaceFaces(definition, nsm, dict_of_point_indexes)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDMTLandXML:LoadSurface", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each P text must hold three values, separated by spaces, tabs or line breaks; entries with
    ''' fewer values are skipped. The first value goes to Y and the second to X; Z takes the rest
    ''' of the text.
    ''' </summary>
    Private Sub LoadSurfacePoints(root As XmlNode, nsm As XmlNamespaceManager, ByRef dict_of_point_indexes As Dictionary(Of Integer, Integer))
        Try
            Dim listOfPoints = root.SelectNodes("ns:Pnts/ns:P", nsm)
            If (Not listOfPoints Is Nothing) Then
                If (listOfPoints.Count > 0) Then
                    Dim str_line As String = String.Empty
                    Dim index_first_space As Integer = 0
                    Dim index_second_space As Integer
                    Dim last_index_of_loopiter As Integer = listOfPoints.Count - 1
                    Dim last_percent As Integer = 0
                    unEdService.ProgressValue(last_percent)
                    For loopIter As Integer = 0 To last_index_of_loopiter
                        ' CInt rounds halves to even. With 200 points, loopIter 1 gives 0.5, which
                        ' rounds to 0 and sends nothing, while loopIter 2 gives 1 and sends 1.
                        If CInt(100 * loopIter / (last_index_of_loopiter + 1)) <> last_percent Then
                            last_percent = CInt(100 * loopIter / (last_index_of_loopiter + 1))
                            unEdService.ProgressValue(last_percent)
                        End If
                        'SAVE POINTS INTO TIN MODULE
                        str_line = String.Join(" ", listOfPoints(loopIter).InnerText.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries))
                        ' The split and join above collapse any run of spaces, tabs and line
                        ' breaks into one space and drop them at the ends. Text "1.5", a tab,
                        ' "2.5", a line break and "3.5" becomes "1.5 2.5 3.5", so a space is never
                        ' at position 0.
                        index_first_space = str_line.IndexOf(" ")
                        If index_first_space > 0 Then
                            index_second_space = str_line.IndexOf(" ", index_first_space + 1)
                            If index_second_space > 0 Then
                                Dim paramPoint As New unEdPoint
                                'SWITCH OF X AND Y
                                paramPoint.Y = StringToNumber(str_line.Substring(0, index_first_space))
                                ' Each coordinate passes as text through StringToNumber, which
                                ' adapts the decimal separator to the current culture when the
                                ' text does not parse as it stands.
                                paramPoint.X = StringToNumber(str_line.Substring(index_first_space + 1, index_second_space - index_first_space - 1))
                                paramPoint.Z = StringToNumber(str_line.Substring(index_second_space + 1))
                                sellaTiaDMTTin.ListOfPoints.Add(paramPoint)
                                ' str_line and index_first_space are reused for the id text and
                                ' the parsed id. A point without an id, or with a non-integer id,
                                ' is still added but gets no dictionary entry.
                                str_line = GetElementAttributeValue(listOfPoints(loopIter), "id")
                                If str_line.Length > 0 Then
                                    If Integer.TryParse(str_line, index_first_space) Then
                                        ' Maps point id to list position. A duplicate id throws,
                                        ' and the catch stops the remaining points while keeping
                                        ' those already added.
                                        dict_of_point_indexes.Add(index_first_space, sellaTiaDMTTin.ListOfPoints.Count - 1)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDMTLandXML:LoadSurfacePoints", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each F text is normalised like the points, and its first three values are converted to
    ''' integers with CType; non-integer text throws, and the catch ends the loop while keeping the
    ''' triangles already added. Values are looked up in the dictionary whenever it has any entry,
    ''' so an id missing from it also throws and ends the loop. When no point had a numeric id, the
    ''' values are used directly as list positions.
    ''' </summary>
    Private Sub LoadSurfaceFaces(root As XmlNode, nsm As XmlNamespaceManager, dict_of_point_indexes As Dictionary(Of Integer, Integer))
        Try
            Dim listOfFaces = root.SelectNodes("ns:Faces/ns:F", nsm)
            If (Not listOfFaces Is Nothing) Then
                If (listOfFaces.Count > 0) Then
                    Dim str_line As String = String.Empty
                    Dim index_first_space As Integer = 0
                    Dim index_second_space As Integer
                    Dim last_index_of_loopiter As Integer = listOfFaces.Count - 1
                    Dim last_percent As Integer = 0
                    unEdService.ProgressValue(last_percent)
                    For loopIter As Integer = 0 To last_index_of_loopiter
                        If CInt(100 * loopIter / (last_index_of_loopiter + 1)) <> last_percent Then
                            last_percent = CInt(100 * loopIter / (last_index_of_loopiter + 1))
                            unEdService.ProgressValue(last_percent)
                        End If
                        'SAVE TRIANGLES INTO TIN MODULE
                        str_line = String.Join(" ", listOfFaces(loopIter).InnerText.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries))
                        index_first_space = str_line.IndexOf(" ")
                        If index_first_space > 0 Then
                            index_second_space = str_line.IndexOf(" ", index_first_space + 1)
                            If index_second_space > 0 Then
                                Dim paramTriangle As New sellaTiaDMTTin.cTriangle
                                paramTriangle.vv0 = CType(str_line.Substring(0, index_first_space), Integer)
                                paramTriangle.vv1 = CType(str_line.Substring(index_first_space + 1, index_second_space - index_first_space - 1), Integer)
                                paramTriangle.vv2 = CType(str_line.Substring(index_second_space + 1), Integer)
                                ' With points of id 101, 102 and 103 loaded at positions 0, 1 and
                                ' 2, the face "101 103 102" becomes vv0 = 0, vv1 = 2, vv2 = 1.
                                If dict_of_point_indexes.Count > 0 Then
                                    paramTriangle.vv0 = dict_of_point_indexes(paramTriangle.vv0)
                                    paramTriangle.vv1 = dict_of_point_indexes(paramTriangle.vv1)
                                    paramTriangle.vv2 = dict_of_point_indexes(paramTriangle.vv2)
                                End If
                                sellaTiaDMTTin.ListOfTriangles.Add(paramTriangle)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDMTLandXML:LoadSurfaceFaces", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the attribute's text, or an empty string when the node is Nothing, has no attributes
    ''' or lacks the attribute; an exception is logged and also yields an empty string. Names are
    ''' matched as given, including any prefix, so "xmlns" finds the default namespace declaration.
    ''' </summary>
    Public Function GetElementAttributeValue(root As XmlNode, strAttributeName As String) As String
        Try
            If (Not root Is Nothing) AndAlso (root.Attributes.Count > 0) Then
                Dim oNode As XmlNode
                oNode = root.Attributes.GetNamedItem(strAttributeName)
                If (Not oNode Is Nothing) Then
                    Return oNode.InnerText
                End If
                Dim attr = root.Attributes(strAttributeName)
                If (Not attr Is Nothing) Then
                    Return attr.Value
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDMTLandXML:GetElementAttributeValue", ex)
        End Try
        Return String.Empty
    End Function

End Module
