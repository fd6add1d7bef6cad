' Writes an XML file of precast sewer manholes and the pipes connected to them, then opens the
' saved file. SaveXMLPrecastSewerManholesFile asks two yes/no questions: whether to export only
' selected manholes, and whether to use Czech. It then builds the root with a language element, a
' manholes list and a pipes list. While each manhole element is built, its inflow and outflow
' pipes are gathered into one shared list, so the pipes list can only be built after the manholes.
' The module-level language flag is set before any pipe element is written, because
' CreatePipeElement reads it for the shape labels.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports sellaTia.TypeLib

Friend Module unEdExportXML

    ''' <summary>
    ''' Module-wide language flag, reset to True at the start of every export and read later by
    ''' CreatePipeElement to choose Czech or English shape labels.
    ''' </summary>
    Dim boolLangIsCZ As Boolean = True

    Public Sub SaveXMLPrecastSewerManholesFile(ByVal strFileName As String)
        Try
            ' An empty file name skips the whole export, so no dialog is shown and nothing is
            ' written.
            If strFileName.Length > 0 Then
                ' Any existing file is deleted before the questions are asked, so if a later step
                ' throws, the old file is gone and no new one replaces it.
                If My.Computer.FileSystem.FileExists(strFileName) Then
                    My.Computer.FileSystem.DeleteFile(strFileName)
                End If
                Dim boolSelectedOnly As Boolean = False
                ' Answering Yes adds the SELECTED filter to the manhole query in
                ' CreateListOfManholeElements.
                If MessageBox.Show(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_selected_manholes_only"), unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                    boolSelectedOnly = True
                End If
                Dim xmlDoc As XmlDocument = New XmlDocument()
                ' The declaration is created without an encoding and then given UTF-8's body name,
                ' which XmlDocument.Save uses as the output encoding.
                Dim xmlDec As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
                xmlDec.Encoding = Text.Encoding.UTF8.BodyName
                xmlDoc.AppendChild(xmlDec)
                Dim xmlRoot As XmlElement = xmlDoc.CreateElement("import_to_sewer_manhole_catalogue")
                xmlDoc.AppendChild(xmlRoot)
                boolLangIsCZ = True
                ' Only a No answer switches the export to English. With YesNo buttons there is no
                ' other way out of the dialog, so Czech is the result of Yes.
                If MessageBox.Show(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_czech_version"), unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                    boolLangIsCZ = False
                End If
                Dim xmlItem As XmlElement = xmlDoc.CreateElement("language")
                If boolLangIsCZ Then
                    xmlItem.InnerText = "CZ"
                Else
                    xmlItem.InnerText = "EN"
                End If
                xmlRoot.AppendChild(xmlItem)
                ' Filled by the manhole pass with each connected pipe once, in the order pipes are
                ' first met; CreateListOfPipeElements then turns it into the pipes element.
                Dim ListOfPipes As List(Of sellaTia.TypeLib.IFeature) = New List(Of sellaTia.TypeLib.IFeature)()
                ' The manholes must be built before the pipes, because this call is what fills
                ' ListOfPipes.
                xmlItem = CreateListOfManholeElements(xmlDoc, boolSelectedOnly, ListOfPipes)
                xmlRoot.AppendChild(xmlItem)
                xmlItem = CreateListOfPipeElements(xmlDoc, ListOfPipes)
                xmlRoot.AppendChild(xmlItem)
                xmlDoc.Save(strFileName)
                If My.Computer.FileSystem.FileExists(strFileName) Then
                    ' Opens the saved file with whatever program the system associates with .xml
                    ' files.
                    Process.Start(strFileName)
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, so the caller gets no signal that the export
            ' failed.
            unEdExportMain.GlobalWriteError("unEdExportXML:SaveXMLPrecastSewerManholesFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Always returns a manholes element, which is empty when the query finds nothing or throws.
    ''' ListOfPipes is filled in place through CreateManholeElement.
    ''' </summary>
    Private Function CreateListOfManholeElements(ByVal xmlDoc As XmlDocument, ByVal boolSelectedOnly As Boolean, ByRef ListOfPipes As List(Of sellaTia.TypeLib.IFeature)) As XmlElement
        Dim xmlList As XmlElement = xmlDoc.CreateElement("manholes")
        Try
            ' Disabled manholes are never exported. With selection only, the filter becomes
            ' "ENABLED=True and SELECTED=True".
            Dim whereClause As String = "ENABLED=True"
            If boolSelectedOnly = True Then
                whereClause &= " and SELECTED=True"
            End If
            ' The pipe table is fetched once here and passed down, so each manhole can query its
            ' connected pipes.
            Dim sTableManhole As IFeatureTable = unEdExportMain.unEdService.Table("k_uzel")
            Dim sTablePipe As IFeatureTable = unEdExportMain.unEdService.Table("k_usek")
            Dim ListOfManholes As List(Of IFeature) = sTableManhole.SelectFeatures(whereClause)
            If Not ListOfManholes Is Nothing AndAlso ListOfManholes.Count > 0 Then
                Dim xmlItem As XmlElement = Nothing
                For intManholeCounter As Integer = 0 To ListOfManholes.Count - 1
                    ' Null entries in the query result are skipped rather than producing an empty
                    ' manhole element.
                    If Not ListOfManholes(intManholeCounter) Is Nothing Then
                        xmlItem = CreateManholeElement(xmlDoc, ListOfManholes(intManholeCounter), sTablePipe, ListOfPipes)
                        xmlList.AppendChild(xmlItem)
                    End If
                Next
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportXML:CreateListOfManholeElements", ex, "")
        End Try
        Return xmlList
    End Function

    ''' <summary>
    ''' Builds one manhole with its terrain and bottom levels, then its outflow pipes, then its
    ''' inflow pipes. Outflow pipes come first because they set direction_point, the reference the
    ''' inflow angles are measured against.
    ''' </summary>
    Private Function CreateManholeElement(ByVal xmlDoc As XmlDocument, ByVal uzel As IFeature, ByVal sTablePipe As IFeatureTable, ByRef ListOfPipes As List(Of sellaTia.TypeLib.IFeature)) As XmlElement
        Dim xmlItem As XmlElement = xmlDoc.CreateElement("manhole")
        Try
            xmlItem.SetAttribute("name", uzel.sellaTiaID)
            Dim xmlManhole As XmlElement = xmlDoc.CreateElement("terrain_level")
            Dim dblValue As Double = 0.0
            ' A DBNull field gives an empty element. Otherwise the value is converted implicitly
            ' under Option Strict Off and rounded to two decimals, for example 245.678 becomes
            ' 245.68. ToString follows the current culture, so the decimal separator may be a
            ' comma.
            If Not uzel.DataRow.Item("teren").[GetType] Is (GetType(System.DBNull)) Then
                dblValue = uzel.DataRow.Item("teren")
                xmlManhole.InnerText = Math.Round(dblValue, 2).ToString()
            Else
                xmlManhole.InnerText = String.Empty
            End If
            xmlItem.AppendChild(xmlManhole)
            xmlManhole = xmlDoc.CreateElement("bottom_level")
            If Not uzel.DataRow.Item("dno").[GetType] Is (GetType(System.DBNull)) Then
                dblValue = uzel.DataRow.Item("dno")
                xmlManhole.InnerText = Math.Round(dblValue, 2).ToString()
            Else
                xmlManhole.InnerText = String.Empty
            End If
            xmlItem.AppendChild(xmlManhole)
            ' Each outflow pipe overwrites this through ByRef, so the last outflow pipe processed
            ' gives the reference point. With no outflow pipes it stays a default-constructed
            ' point.
            Dim direction_point As sellaTia.TypeLib.unEdPoint = Nothing
            ' Pipes starting at this manhole are matched by source table name and ID. Single
            ' quotes in the ID are doubled so the filter string stays valid, for example O'1
            ' becomes O''1.
            Dim whereClause As String = String.Format("ENABLED=True AND FROM_FEATURE='{0}' AND FROM_FEATURE_ID='{1}'", "k_uzel", Replace(uzel.sellaTiaID, "'", "''"))
            Dim ListOfPipesFrom As List(Of IFeature) = sTablePipe.SelectFeatures(whereClause)
            If Not ListOfPipesFrom Is Nothing AndAlso ListOfPipesFrom.Count > 0 Then
                For j As Integer = 0 To ListOfPipesFrom.Count - 1
                    If Not ListOfPipesFrom(j) Is Nothing Then
                        xmlManhole = CreateManholeOutflowPipeElement(xmlDoc, uzel, ListOfPipesFrom(j), direction_point)
                        xmlItem.AppendChild(xmlManhole)
                        ' Contains prevents duplicates: a pipe that joins two exported manholes
                        ' shows up as outflow of one and inflow of the other but is listed once.
                        If ListOfPipes.Contains(ListOfPipesFrom(j)) = False Then
                            ListOfPipes.Add(ListOfPipesFrom(j))
                        End If
                    End If
                Next
            Else
                ' The default point stands in as the direction reference when the manhole has no
                ' outflow pipe.
                direction_point = New sellaTia.TypeLib.unEdPoint()
            End If
            ' Same lookup as above but on the pipe's end, which gives the pipes flowing into this
            ' manhole.
            whereClause = String.Format("ENABLED=True AND TO_FEATURE='{0}' AND TO_FEATURE_ID='{1}'", "k_uzel", Replace(uzel.sellaTiaID, "'", "''"))
            Dim ListOfPipesTo As List(Of IFeature) = sTablePipe.SelectFeatures(whereClause)
            If Not ListOfPipesTo Is Nothing AndAlso ListOfPipesTo.Count > 0 Then
                For j As Integer = 0 To ListOfPipesTo.Count - 1
                    If Not ListOfPipesTo(j) Is Nothing Then
                        xmlManhole = CreateManholeInflowPipeElement(xmlDoc, uzel, ListOfPipesTo(j), direction_point)
                        xmlItem.AppendChild(xmlManhole)
                        If ListOfPipes.Contains(ListOfPipesTo(j)) = False Then
                            ListOfPipes.Add(ListOfPipesTo(j))
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportXML:CreateManholeElement", ex, "")
        End Try
        Return xmlItem
    End Function

    ''' <summary>
    ''' Builds an outflow pipe entry and, as a side effect, sets direction_point for the caller's
    ''' later inflow angles.
    ''' </summary>
    Private Function CreateManholeOutflowPipeElement(ByVal xmlDoc As XmlDocument, ByVal uzel As IFeature, ByVal usek As IFeature, ByRef direction_point As sellaTia.TypeLib.unEdPoint) As XmlElement
        Dim xmlItem As XmlElement = xmlDoc.CreateElement("outflow_pipe")
        Try
            Dim dblValue As Double = 0
            xmlItem.SetAttribute("name", usek.sellaTiaID)
            Dim xmlPipe As XmlElement = xmlDoc.CreateElement("connection_level")
            ' Uses the pipe's vtok level if present, otherwise falls back to the manhole's bottom
            ' level, and leaves the text empty only when both are DBNull.
            If Not usek.DataRow.Item("vtok").[GetType] Is (GetType(System.DBNull)) Then
                dblValue = usek.DataRow.Item("vtok")
                xmlPipe.InnerText = Math.Round(dblValue, 2).ToString()
            Else
                If Not uzel.DataRow.Item("dno").[GetType] Is (GetType(System.DBNull)) Then
                    dblValue = uzel.DataRow.Item("dno")
                    xmlPipe.InnerText = Math.Round(dblValue, 2).ToString()
                Else
                    xmlPipe.InnerText = String.Empty
                End If
            End If
            xmlItem.AppendChild(xmlPipe)
            ' Vertex 1 is the pipe's second point, the first one after the manhole end. For
            ' vertices [A, B, C] the direction is B. A pipe with fewer than two vertices throws
            ' here, and direction_point keeps its earlier value.
            Dim index As Integer = 1
            direction_point = New sellaTia.TypeLib.unEdPoint(usek.GraphicObject.Vertexes.Item(index).X, usek.GraphicObject.Vertexes.Item(index).Y, usek.GraphicObject.Vertexes.Item(index).Z)
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportXML:CreateManholeOutflowPipeElement", ex, "")
        End Try
        Return xmlItem
    End Function

    ''' <summary>
    ''' Builds an inflow pipe entry with a connection level and an oriented angle at the manhole
    ''' between the incoming pipe and the outflow direction.
    ''' </summary>
    Private Function CreateManholeInflowPipeElement(ByVal xmlDoc As XmlDocument, ByVal uzel As IFeature, ByVal usek As IFeature, ByVal direction_point As sellaTia.TypeLib.unEdPoint) As XmlElement
        Dim xmlItem As XmlElement = xmlDoc.CreateElement("inflow_pipe")
        Try
            Dim dblValue As Double = 0
            xmlItem.SetAttribute("name", usek.sellaTiaID)
            Dim xmlPipe As XmlElement = xmlDoc.CreateElement("connection_level")
            ' Same fallback order as for outflow, but the pipe's level comes from vytok.
            If Not usek.DataRow.Item("vytok").[GetType] Is (GetType(System.DBNull)) Then
                dblValue = usek.DataRow.Item("vytok")
                xmlPipe.InnerText = Math.Round(dblValue, 2).ToString()
            Else
                If Not uzel.DataRow.Item("dno").[GetType] Is (GetType(System.DBNull)) Then
                    dblValue = uzel.DataRow.Item("dno")
                    xmlPipe.InnerText = Math.Round(dblValue, 2).ToString()
                Else
                    xmlPipe.InnerText = String.Empty
                End If
            End If
            xmlItem.AppendChild(xmlPipe)
            ' The manhole's first vertex serves as the vertex of the angle.
            Dim center As sellaTia.TypeLib.unEdPoint = New sellaTia.TypeLib.unEdPoint(uzel.GraphicObject.Vertexes.Item(0).X, uzel.GraphicObject.Vertexes.Item(0).Y, uzel.GraphicObject.Vertexes.Item(0).Z)
            ' Count - 2 picks the pipe's second-to-last point, the last one before it reaches the
            ' manhole. For vertices [P, Q, R] the index is 1, giving Q.
            Dim index As Integer = usek.GraphicObject.Vertexes.Count - 2
            Dim dblAngle As Double = unEdExportMain.GetAngleBetweenThreePoints_Oriented(New sellaTia.TypeLib.unEdPoint(usek.GraphicObject.Vertexes.Item(index).X, usek.GraphicObject.Vertexes.Item(index).Y, usek.GraphicObject.Vertexes.Item(index).Z), center, direction_point)
            xmlPipe = xmlDoc.CreateElement("angle")
            ' The angle is written rounded to two decimals, in whatever orientation and units
            ' GetAngleBetweenThreePoints_Oriented returns.
            xmlPipe.InnerText = Math.Round(dblAngle, 2).ToString()
            xmlItem.AppendChild(xmlPipe)
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportXML:CreateManholeOutflowPipeElement", ex, "")
        End Try
        Return xmlItem
    End Function

    ''' <summary>
    ''' Writes one pipe element per non-null entry, in the order the manhole pass collected them. An
    ''' empty list gives an empty pipes element.
    ''' </summary>
    Private Function CreateListOfPipeElements(ByVal xmlDoc As XmlDocument, ByVal ListOfPipes As List(Of sellaTia.TypeLib.IFeature)) As XmlElement
        Dim xmlList As XmlElement = xmlDoc.CreateElement("pipes")
        Try
            If ListOfPipes.Count > 0 Then
                Dim xmlItem As XmlElement = Nothing
                For intPipeCounter As Integer = 0 To ListOfPipes.Count - 1
                    If Not ListOfPipes(intPipeCounter) Is Nothing Then
                        xmlItem = CreatePipeElement(xmlDoc, ListOfPipes(intPipeCounter))
                        xmlList.AppendChild(xmlItem)
                    End If
                Next
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportXML:CreateListOfPipeElements", ex, "")
        End Try
        Return xmlList
    End Function

    Private Function CreatePipeElement(ByVal xmlDoc As XmlDocument, ByVal usek As IFeature) As XmlElement
        Dim xmlItem As XmlElement = xmlDoc.CreateElement("pipe")
        Try
            xmlItem.SetAttribute("name", usek.sellaTiaID)
            Dim xmlPipe As XmlElement = xmlDoc.CreateElement("material")
            ' Material is copied as text, and DBNull gives an empty element.
            If Not usek.DataRow.Item("c_material").[GetType] Is (GetType(System.DBNull)) Then
                xmlPipe.InnerText = usek.DataRow.Item("c_material").ToString()
            Else
                xmlPipe.InnerText = String.Empty
            End If
            xmlItem.AppendChild(xmlPipe)
            xmlPipe = xmlDoc.CreateElement("shape")
            ' Starts at -1, so a DBNull shape code leaves the shape text empty while the dimension
            ' switch below still writes "0".
            Dim intShape As Integer = -1
            If Not usek.DataRow.Item("c_profil_typ").[GetType] Is (GetType(System.DBNull)) Then
                intShape = usek.DataRow.Item("c_profil_typ")
                ' Codes -1 to 4 map to labels in the chosen language, and any other code gives
                ' empty text.
                Select Case intShape
                    Case -1
                        If boolLangIsCZ Then
                            xmlPipe.InnerText = "nedefinováno"
                        Else
                            xmlPipe.InnerText = "not defined"
                        End If
                    Case 0
                        If boolLangIsCZ Then
                            xmlPipe.InnerText = "uživatelský"
                        Else
                            xmlPipe.InnerText = "user defined"
                        End If
                    Case 1
                        If boolLangIsCZ Then
                            xmlPipe.InnerText = "kruh"
                        Else
                            xmlPipe.InnerText = "circle"
                        End If
                    Case 2
                        If boolLangIsCZ Then
                            xmlPipe.InnerText = "vejce"
                        Else
                            xmlPipe.InnerText = "egg"
                        End If
                    Case 3
                        If boolLangIsCZ Then
                            xmlPipe.InnerText = "tlama"
                        Else
                            xmlPipe.InnerText = "mouth"
                        End If
                    Case 4
                        If boolLangIsCZ Then
                            xmlPipe.InnerText = "obdélník"
                        Else
                            xmlPipe.InnerText = "rectangle"
                        End If
                    Case Else
                        xmlPipe.InnerText = String.Empty
                End Select
            Else
                xmlPipe.InnerText = String.Empty
            End If
            xmlItem.AppendChild(xmlPipe)
            xmlPipe = xmlDoc.CreateElement("dimension")
            Dim dblWidth As Double = 0
            Dim dblHeight As Double = 0
            Dim strProfil As String = String.Empty
            ' DBNull width or height stays 0, so the dimension for that side comes out as 0.
            If Not usek.DataRow.Item("sirka").[GetType] Is (GetType(System.DBNull)) Then
                dblWidth = usek.DataRow.Item("sirka")
            End If
            If Not usek.DataRow.Item("vyska").[GetType] Is (GetType(System.DBNull)) Then
                dblHeight = usek.DataRow.Item("vyska")
            End If
            If Not usek.DataRow.Item("c_profil_nazev").[GetType] Is (GetType(System.DBNull)) Then
                strProfil = usek.DataRow.Item("c_profil_nazev").ToString()
            End If
            ' Sizes are converted by multiplying by 1000 and rounding with CInt. A circle writes
            ' only the height, so 0.3 gives "300". Egg, mouth and rectangle write width/height, so
            ' 0.6 and 0.9 give "600/900". A user-defined shape writes the profile name instead.
            Select Case intShape
                Case -1
                    xmlPipe.InnerText = "0"
                Case 0
                    xmlPipe.InnerText = strProfil
                Case 1
                    xmlPipe.InnerText = CInt(1000 * dblHeight).ToString()
                Case 2
                    xmlPipe.InnerText = String.Format("{0}/{1}", CInt(1000 * dblWidth), CInt(1000 * dblHeight))
                Case 3
                    xmlPipe.InnerText = String.Format("{0}/{1}", CInt(1000 * dblWidth), CInt(1000 * dblHeight))
                Case 4
                    xmlPipe.InnerText = String.Format("{0}/{1}", CInt(1000 * dblWidth), CInt(1000 * dblHeight))
                Case Else
                    xmlPipe.InnerText = "0"
            End Select
            xmlItem.AppendChild(xmlPipe)
            xmlPipe = xmlDoc.CreateElement("slope")
            ' Slope is rounded to two decimals, and a DBNull slope is written as "0" rather than
            ' left empty.
            If Not usek.DataRow.Item("sklon").[GetType] Is (GetType(System.DBNull)) Then
                Dim dblValue As Double = usek.DataRow.Item("sklon")
                xmlPipe.InnerText = Math.Round(dblValue, 2).ToString()
            Else
                xmlPipe.InnerText = "0"
            End If
            xmlItem.AppendChild(xmlPipe)
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportXML:CreatePipeElement", ex, "")
        End Try
        Return xmlItem
    End Function

End Module
