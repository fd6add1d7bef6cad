' Holds the shared state and helpers of the sellaTia.Brararex.Kanal plug-in: finding the host
' service, the settings file, dialogs, grid clipboard handling, opening and translating forms,
' splitting line features with new nodes, SpreadsheetGear tables, and crossing points of sewer
' lines with other layers. CreateInstanceOfSellaTiaService must run first, because most members
' use sellaTiaService or objFactory without a check and GlobalWriteError drops errors until the
' service exists. RunCrossingComputation rebuilds the module-wide ListOfCrossingPoints, which
' GetIndexesOfCrossingPointsOnLine searches. The dialogs share strApplicationPath and the host's
' ActiveDirectory, so one choice becomes the next dialog's start folder.
Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports SpreadsheetGear

Module sellaTiaObvebexMain

#Region "VARIABLES and CONSTANTS"

    ''' <summary>
    ''' Starts as the user's Personal folder. ShowOpenFileDialogue and ShowSaveFileDialogue reset it
    ''' to the host's ActiveDirectory before each dialog, and ShowFolderBrowserDialog resets it to
    ''' the project's folder; each of them then stores the folder the user picked.
    ''' CheckDirectoryExists falls back to whatever value it holds at that moment.
    ''' </summary>
    Friend strApplicationPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    Friend CommonData As New CommonData
    Friend dictOfPageSetup As New Dictionary(Of String, String)

    ''' <summary>
    ''' Set once by CreateInstanceOfSellaTiaService and reused afterwards. Until it is set,
    ''' GlobalWriteError discards errors, and most helpers here fail with a null reference because
    ''' they call the service without checking it.
    ''' </summary>
    Friend sellaTiaService As unEdServis
    ''' <summary>
    ''' Taken from the service in the same step as sellaTiaService. Every routine here that builds
    ''' graphic objects, styles, features or feature connections goes through it.
    ''' </summary>
    Friend objFactory As IObjectFactory

    ''' <summary>
    ''' These defaults apply until LoadApplicationSettings finds the same names in
    ''' sellaTiaObvebexKanal.xml.
    ''' </summary>
    Friend HydraulicCalculationAuthor As Integer = CalculationAuthor.CHEZY
    ''' <summary>
    ''' RefreshAllLongProfForms acts only on 5 or 6, which choose between the two long-profile form
    ''' classes. Any other value, whether a default or read from the settings file, makes it refresh
    ''' nothing.
    ''' </summary>
    Friend LongProfVersion As Integer = 5
    Friend LongProfFont As String = "Arial"
    Friend LongProfTitle As String = "sewer {0}"

    Friend TableOfCharactericticsDataReport As String = "obvebex4_data_report_pipe_version_1.xml"
    ''' <summary>
    ''' When True, ShowDialogueOfObject passes the feature's ID to the form's AccelerateDialogueLoad
    ''' before showing the feature, for an open form and for a new one alike.
    ''' </summary>
    Friend AccelerateDialogueLoad As Boolean = False
    ''' <summary>
    ''' Saved with Double.ToString, so the file holds the decimal separator of the culture that
    ''' wrote it. LoadApplicationSettings runs the text through StringToNumber before CDbl so it
    ''' parses under the current culture.
    ''' </summary>
    Friend FlowThroughSystemBottomLevelDifference As Double = 0.05    '[UOM]

    ''' <summary>
    ''' Stays Nothing until a crossing step finds a point, since each step creates it only right
    ''' before its first AddRange. RunCrossingComputation clears it instead of replacing it, so
    ''' anyone holding the list sees it emptied. Readers must test for Nothing as well as for zero
    ''' items.
    ''' </summary>
    Friend ListOfCrossingPoints As List(Of structCrossingPoint) = Nothing
    Friend bDrawCrossingPoints As Boolean = False

#End Region 'VARIABLES and CONSTANTS

#Region "FUNCTIONS and PROCEDURES"

    ''' <summary>
    ''' Add Addin to list of Addins
    ''' </summary>
    Friend Sub CreateInstanceOfSellaTiaService()
        ' Does nothing if a service is already set, so repeated calls keep the first instance and
        ' its factory.
        Try
            If IsNothing(sellaTiaObvebexMain.sellaTiaService) Then
                ' Assembly.Load resolves the display name "sellaTia" and throws when the assembly
                ' cannot be found, so a missing assembly ends up in the Catch below and is shown
                ' in the message box there.
                Dim sellatiaAsm As Reflection.Assembly = Reflection.Assembly.Load("sellaTia")
                If Not sellatiaAsm Is Nothing Then
                    ' Types are matched on their simple Name, ignoring the namespace. The first
                    ' match is built through its parameterless constructor and cast to unEdServis,
                    ' and its factory is read at once. When no type is named unEdServis, both
                    ' fields stay Nothing and no message is shown.
                    For Each objType As Type In sellatiaAsm.GetTypes
                        If String.Equals(objType.Name, "unEdServis") Then
                            sellaTiaService = CType(Activator.CreateInstance(objType), unEdServis)
                            objFactory = sellaTiaService.GetObjectFactory
                            Exit For
                        End If
                    Next 'objType
                    sellatiaAsm = Nothing
                Else
                    MessageBox.Show("sellaTia.unEdServis not available", "ERROR", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            ' Errors raised before sellaTiaService is set are shown in a message box, because
            ' GlobalWriteError needs the service.
            If sellaTiaObvebexMain.sellaTiaService Is Nothing Then
                MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' If the service was already set before the failure, for example when GetObjectFactory
            ' throws, no message box appears and this call reports the error through the host.
            ' Otherwise this call does nothing.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:CreateInstanceOfSellaTiaService", ex)
        End Try
    End Sub

    ''' <summary>
    ''' objFactory must already be set by CreateInstanceOfSellaTiaService. The single point is
    ''' wrapped in a list because the factory takes a vertex list.
    ''' </summary>
    Friend Function CreateNewPointFeature(ByVal index As Integer, ByVal strSellaTiaID As String, ByVal pt As unEdPoint) As IFeature
        Dim ptlist As New List(Of unEdPoint)
        ptlist.Add(pt)
        ' The geometry and the style are both requested for enumGraphicObjectType.Point, so the
        ' feature's look matches its type. The style is attached after GetNewFeature because that
        ' call takes only geometry, index and ID.
        Dim go As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.Point, ptlist)
        Dim gos As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.Point)
        Dim nf As IFeature = objFactory.GetNewFeature(go, index, strSellaTiaID)
        nf.Style = gos
        Return nf
    End Function

    ''' <summary>
    ''' Works like CreateNewPointFeature, but hands pt_list to the factory as a UsekObjekt geometry,
    ''' without building a new list, and attaches a style of the same type. objFactory must already
    ''' be set.
    ''' </summary>
    Friend Function CreateNewEdgeFeature(ByVal index As Integer, ByVal strSellaTiaID As String, ByVal pt_list As List(Of unEdPoint)) As IFeature
        Dim go As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, pt_list)
        Dim gos As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
        Dim nf As IFeature = objFactory.GetNewFeature(go, index, strSellaTiaID)
        nf.Style = gos
        Return nf
    End Function

    ''' <summary>
    ''' Tries five candidates in order and returns the first that is non-empty and names an existing
    ''' folder: the argument, the host's project name, strApplicationPath, the host's
    ''' ActiveDirectory, and finally the Personal folder, which is returned without a check. A
    ''' project name that is a file path fails DirectoryExists and is passed over. A Nothing
    ''' argument throws on Length, since nothing here catches it.
    ''' </summary>
    Friend Function CheckDirectoryExists(ByVal strSelectedDirectory As String) As String
        If strSelectedDirectory.Length < 1 OrElse Not My.Computer.FileSystem.DirectoryExists(strSelectedDirectory) Then
            strSelectedDirectory = sellaTiaService.GetProjectName
            If strSelectedDirectory.Length < 1 OrElse Not My.Computer.FileSystem.DirectoryExists(strSelectedDirectory) Then
                strSelectedDirectory = strApplicationPath
                If strSelectedDirectory.Length < 1 OrElse Not My.Computer.FileSystem.DirectoryExists(strSelectedDirectory) Then
                    strSelectedDirectory = sellaTiaService.ActiveDirectory
                    If strSelectedDirectory.Length < 1 OrElse Not My.Computer.FileSystem.DirectoryExists(strSelectedDirectory) Then
                        strSelectedDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                    End If
                End If
            End If
        End If
        Return strSelectedDirectory
    End Function

    ''' <summary>
    ''' Drops everything from the last dot of the host's project name and appends the suffix.
    ''' Example: project "C:\data\net.prj" and suffix "_long.xlsx" give "C:\data\net_long.xlsx".
    ''' When the name has no dot after its first character, as with an empty project name, the
    ''' translated "new_file_name" text is used instead.
    ''' </summary>
    Friend Function GetNewFileByGetProjectDirectoryAndName(ByVal strPartOfFileNameWithExtension As String) As String
        Dim strFileName As String = sellaTiaService.GetProjectName
        Dim i As Integer = strFileName.LastIndexOf(".")
        If i > 0 Then
            strFileName = strFileName.Substring(0, i)
        Else
            strFileName = UpdateLanguageOfTextItem("new_file_name")
        End If
        Return strFileName & strPartOfFileNameWithExtension
    End Function

    ''' <summary>
    ''' Builds a DataColumn typed by T. max_length is applied only when T is String; columns of any
    ''' other type keep the DataColumn default, whatever max_length was passed.
    ''' </summary>
    Friend Function GetNewColumn(Of T)(ByVal strName As String, ByVal strCaption As String, Optional ByVal max_length As Integer = 0) As DataColumn
        Dim dcColumn As New DataColumn
        With dcColumn
            .DataType = GetType(T)
            .ColumnName = strName
            .Caption = strCaption
            If GetType(T) Is GetType(String) Then
                .MaxLength = max_length
            End If
        End With
        Return dcColumn
    End Function

    ''' <summary>
    ''' The current culture's decimal separator is turned into ".", so "3,25" becomes "3.25".
    ''' Non-numeric values are returned as they are, and Nothing gives "" after the error is
    ''' logged.
    ''' </summary>
    Friend Function GetSQLFormOfNumber(ByVal obj As Object) As String
        Dim s As String = ""
        Try
            s = obj.ToString
            ' IsNumeric tests the object itself, so text such as "abc,def" or an empty string
            ' skips the replacement. Only the culture's decimal separator is touched, and every
            ' occurrence of it is replaced.
            If IsNumeric(obj) Then
                Dim NumDecSep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                If s.Contains(NumDecSep) Then
                    s = s.Replace(NumDecSep, ".")
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetSQLFormOfNumber", ex)
        End Try
        Return s
    End Function

    ''' <summary>
    ''' Returns text, not a number. If the text does not parse without thousands separators (so "0,5"
    ''' under en-US is not 5), ".", "," and "#" are replaced in turn by the current culture's decimal
    ''' separator, the replacements add up, and the loop stops at the first one that parses. Example
    ''' with ",": "0.05" becomes "0,05".
    ''' </summary>
    Friend Function StringToNumber(ByVal strText As String) As String
        Dim NumDecSep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim enGroupSeparator() As String = {".", ",", "#"}
        Dim dResult As Double = 0.0
        ' NumberStyles.Float allows a sign, an exponent, a decimal point and surrounding white
        ' space, but no group separators. Example under a "." culture: "1,5" fails the first
        ' parse, the "." pass changes nothing and fails, and the "," pass gives "1.5", which
        ' parses. If no pass parses, the text comes back with all three characters replaced, and a
        ' later CDbl throws.
        If Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, dResult) = False Then
            For i As Integer = 0 To enGroupSeparator.Length - 1
                strText = strText.Replace(enGroupSeparator(i), NumDecSep)
                If Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, dResult) = True Then Exit For
            Next
        End If
        Return strText
    End Function

    Friend Function GetAutoincrementUniqueInt32(ByVal dt As DataTable, Optional ByVal column_name As String = "OBJECTID") As Integer
        ' Compute evaluates MAX over every row, since the filter is empty. It yields DBNull for a
        ' table without rows or with only null values, which is mapped to 0 so the first ID is 1.
        ' Example: a largest OBJECTID of 41 gives 42. The column name goes into the expression
        ' text unquoted, so a name with spaces or special characters must be given in brackets.
        Dim inrMaxOBJECTID As Object = dt.Compute(String.Format("MAX({0})", column_name), "")
        If inrMaxOBJECTID.GetType Is GetType(System.DBNull) Then
            inrMaxOBJECTID = 0
        End If
        Return 1 + Convert.ToInt32(inrMaxOBJECTID)
    End Function

    ''' <summary>
    ''' Same rule as GetAutoincrementUniqueInt32, with Int64 arithmetic. The Int32 version throws
    ''' OverflowException when the maximum is Integer.MaxValue or larger; this one does not, as long
    ''' as the maximum is below Long.MaxValue.
    ''' </summary>
    Friend Function GetAutoincrementUniqueInt64(ByVal dt As DataTable, Optional ByVal column_name As String = "OBJECTID") As Long
        Dim inrMaxOBJECTID As Object = dt.Compute(String.Format("MAX({0})", column_name), "")
        If inrMaxOBJECTID.GetType Is GetType(System.DBNull) Then
            inrMaxOBJECTID = 0
        End If
        Return 1 + Convert.ToInt64(inrMaxOBJECTID)
    End Function

    ''' <summary>
    ''' Overrides the module's setting fields from sellaTiaObvebexKanal.xml in the host's
    ''' application-data folder, the file SaveApplicationSettings writes. A missing file leaves
    ''' every field as it is, and any failure is logged.
    ''' </summary>
    Friend Sub LoadApplicationSettings()
        Try
            Dim strFilePath As String = sellaTiaService.GetDirectoryName_SpecialFolderApplicationData
            strFilePath = My.Computer.FileSystem.CombinePath(strFilePath, "sellaTiaObvebexKanal.xml")
            If My.Computer.FileSystem.FileExists(strFilePath) Then
                Dim xmlDoc As New Xml.XmlDocument
                xmlDoc.Load(strFilePath)
                Dim xmlEditor As Xml.XmlNode = xmlDoc.DocumentElement
                ' Every child of the root element is visited, and the root's own name is not
                ' checked. Names not listed below, including comment and whitespace nodes, are
                ' ignored. A setting given twice takes its last value, and an empty value
                ' attribute keeps the current one.
                For i As Integer = 0 To xmlEditor.ChildNodes.Count - 1
                    Dim strNodeName As String = xmlEditor.ChildNodes.Item(i).Name
                    Select Case strNodeName
                        Case "HydraulicCalculationAuthor"
                            ' A missing value attribute makes ItemOf return Nothing, and Value
                            ' then throws. CInt, CBool and CDbl throw the same way on text they
                            ' cannot convert. The outer Catch logs the error and the loop ends, so
                            ' settings in later elements are not read while earlier ones are
                            ' already applied.
                            Dim s As String = xmlEditor.ChildNodes.Item(i).Attributes.ItemOf("value").Value
                            If s.Length > 0 Then
                                HydraulicCalculationAuthor = CInt(s)
                            End If
                        Case "LongProfVersion"
                            Dim s As String = xmlEditor.ChildNodes.Item(i).Attributes.ItemOf("value").Value
                            If s.Length > 0 Then
                                LongProfVersion = CInt(s)
                            End If
                        Case "LongProfFont"
                            Dim s As String = xmlEditor.ChildNodes.Item(i).Attributes.ItemOf("value").Value
                            If s.Length > 0 Then
                                LongProfFont = s
                            End If
                        Case "LongProfTitle"
                            Dim s As String = xmlEditor.ChildNodes.Item(i).Attributes.ItemOf("value").Value
                            If s.Length > 0 Then
                                LongProfTitle = s
                            End If
                        Case "AccelerateDialogueLoad"
                            Dim s As String = xmlEditor.ChildNodes.Item(i).Attributes.ItemOf("value").Value
                            If s.Length > 0 Then
                                ' CBool accepts the "True"/"False" text that
                                ' SaveApplicationSettings writes, and also numeric text, where any
                                ' value other than 0 gives True.
                                AccelerateDialogueLoad = CBool(s)
                            End If
                        Case "FlowThroughSystemBottomLevelDifference"
                            Dim s As String = xmlEditor.ChildNodes.Item(i).Attributes.ItemOf("value").Value
                            If s.Length > 0 Then
                                ' Example under a "." culture: "0,05" from a file written under a
                                ' "," culture fails the first parse, passes through the "." step
                                ' unchanged, and becomes "0.05" at the "," step, which CDbl then
                                ' reads as 0.05.
                                FlowThroughSystemBottomLevelDifference = CDbl(StringToNumber(s))
                            End If
                        Case "TableOfCharactericticsDataReport"
                            Dim s As String = xmlEditor.ChildNodes.Item(i).Attributes.ItemOf("value").Value
                            If s.Length > 0 Then
                                TableOfCharactericticsDataReport = s
                            End If
                    End Select

                Next 'i
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:LoadApplicationSettings", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every field that LoadApplicationSettings reads, each as an element with a value
    ''' attribute under the root sellaTiaObvebexKanal, and replaces the whole file. Errors, such as
    ''' a missing folder, are logged and not passed to the caller.
    ''' </summary>
    Friend Sub SaveApplicationSettings()
        Try
            Dim strFilePath As String = sellaTiaService.GetDirectoryName_SpecialFolderApplicationData
            strFilePath = My.Computer.FileSystem.CombinePath(strFilePath, "sellaTiaObvebexKanal.xml")
            Dim xmlDoc As New Xml.XmlDocument
            ' The declaration names the encoding of Encoding.Default. XmlDocument.Save with a path
            ' writes the file in the encoding its declaration names, so the header and the bytes
            ' agree.
            Dim xmlDeclaration As Xml.XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
            xmlDeclaration.Encoding = System.Text.Encoding.Default.HeaderName
            xmlDoc.AppendChild(xmlDeclaration)
            Dim xmlRoot As Xml.XmlElement = xmlDoc.CreateElement("sellaTiaObvebexKanal")
            xmlDoc.AppendChild(xmlRoot)
            Dim xmlItem As Xml.XmlElement = xmlDoc.CreateElement("HydraulicCalculationAuthor")
            xmlItem.SetAttribute("value", HydraulicCalculationAuthor.ToString)
            xmlRoot.AppendChild(xmlItem)
            xmlItem = xmlDoc.CreateElement("LongProfVersion")
            xmlItem.SetAttribute("value", LongProfVersion.ToString)
            xmlRoot.AppendChild(xmlItem)
            xmlItem = xmlDoc.CreateElement("LongProfFont")
            xmlItem.SetAttribute("value", LongProfFont)
            xmlRoot.AppendChild(xmlItem)
            xmlItem = xmlDoc.CreateElement("LongProfTitle")
            xmlItem.SetAttribute("value", LongProfTitle)
            xmlRoot.AppendChild(xmlItem)
            xmlItem = xmlDoc.CreateElement("AccelerateDialogueLoad")
            xmlItem.SetAttribute("value", AccelerateDialogueLoad.ToString)
            xmlRoot.AppendChild(xmlItem)
            xmlItem = xmlDoc.CreateElement("FlowThroughSystemBottomLevelDifference")
            xmlItem.SetAttribute("value", FlowThroughSystemBottomLevelDifference.ToString)
            xmlRoot.AppendChild(xmlItem)
            xmlItem = xmlDoc.CreateElement("TableOfCharactericticsDataReport")
            xmlItem.SetAttribute("value", TableOfCharactericticsDataReport)
            xmlRoot.AppendChild(xmlItem)
            xmlDoc.Save(strFilePath)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:SaveApplicationSettings", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new list with a new sellaTiaPoint from each source point. The splitting code
    ''' edits this list while the feature gets new vertexes.
    ''' </summary>
    Friend Function GetHardCopyOfListOfVertexes(ByVal source_list As List(Of unEdPoint)) As List(Of unEdPoint)
        Dim l As New List(Of unEdPoint)
        ' An empty source gives an empty list, and Nothing throws. Each item is rebuilt with New,
        ' so the result holds new point objects rather than the source's ones.
        For i As Integer = 0 To source_list.Count - 1
            l.Add(New unEdPoint(source_list.Item(i)))
        Next 'i
        Return l
    End Function

    ''' <summary>
    ''' Every report is tagged with the plug-in name "sellaTia.Brararex.Kanal" and the caller's
    ''' procedure name. AddInfo is passed through unchanged and is empty by default. When
    ''' sellaTiaService is Nothing, the error is dropped without any message.
    ''' </summary>
    Friend Sub GlobalWriteError(ByVal ProcedureName As String, ByVal ex As Exception, Optional ByVal AddInfo As String = "")
        If sellaTiaObvebexMain.sellaTiaService IsNot Nothing Then
            sellaTiaObvebexMain.sellaTiaService.ReportError("sellaTia.Brararex.Kanal", ProcedureName, ex, AddInfo)
        End If
    End Sub

    ''' <summary>
    ''' Empties a drop-down list bound to a table. Under Mono one SelectedIndex = -1, as a SelectedValue that
    ''' is not listed, moves the list to its first row; a second one empties it. An empty list stays empty when
    ''' it is given a value that is not listed.
    ''' </summary>
    Friend Sub ClearComboBox(ByVal box As ComboBox)
        box.SelectedIndex = -1
        box.SelectedIndex = -1
    End Sub

    Friend Sub DataGridViewCopyData(ByVal DataGrid As DataGridView)
        ' With no cell selected nothing is copied; the copy follows the grid's
        ' ClipboardCopyMode.
        Dim content As DataObject = DataGrid.GetClipboardContent()
        If content Is Nothing Then Exit Sub
        ' Only the text format is placed on the clipboard, replacing the other formats that
        ' GetClipboardContent builds. That text holds the cells row by row, tab separated, which
        ' is the layout DataGridViewPasteData splits.
        Clipboard.SetText(content.GetText())
    End Sub

    Friend Sub DataGridViewPasteData(ByRef DataGrid As DataGridView, Optional ByVal boolAddRowsIfNeeded As Boolean = False)
        Try
            ' Windows clipboard rows end in CR LF, which is turned into CR before splitting, so
            ' the last piece is empty. That piece is dropped below.
            Dim astrClipboardRows() As String = Clipboard.GetText.Replace(vbCrLf, vbCr).Split(vbCr)
            If astrClipboardRows.Length < 1 Then Exit Sub
            If astrClipboardRows(astrClipboardRows.Length - 1).Trim.Length < 1 Then
                ' Example: two rows, each ending in CR LF, split into three pieces, the last one
                ' empty; removing it leaves two rows. Only a trailing piece that is blank after
                ' Trim is removed, and a text without a final line break keeps every piece.
                Dim LL As List(Of String) = astrClipboardRows.ToList
                LL.RemoveAt(LL.Count - 1)
                astrClipboardRows = LL.ToArray
            End If
            If astrClipboardRows.Length < 1 Then Exit Sub

            'find start position
            Dim i_selected_row As Integer = (From data In DataGrid.SelectedCells Select CType(data, DataGridViewCell).RowIndex).ToList.Min
            Dim i_selected_column As Integer = (From data In DataGrid.SelectedCells Select CType(data, DataGridViewCell).ColumnIndex).ToList.Min

            ' Example: 10 rows, start row 8 and 5 clipboard rows leave room for 2, so with
            ' boolAddRowsIfNeeded RowCount becomes 13. Setting RowCount throws when the grid is
            ' bound to a DataSource, which ends the paste before any cell changes. Without the
            ' flag, the surplus rows are dropped.
            Dim inrControlRows As Integer = DataGrid.RowCount - i_selected_row
            If inrControlRows < astrClipboardRows.Length AndAlso boolAddRowsIfNeeded Then
                DataGrid.RowCount += (astrClipboardRows.Length - inrControlRows)
            End If

            Dim dgvCell As DataGridViewCell
            For Each strClipboardRow As String In astrClipboardRows
                ' Once the row index passes the last row, every remaining clipboard row is
                ' skipped, but the loop still runs to the end of the clipboard text.
                If i_selected_row >= DataGrid.RowCount Then Continue For
                ' A blank clipboard row is skipped without advancing the grid row, so the next
                ' clipboard row lands where the blank one would have gone.
                If strClipboardRow.Length < 1 Then
                    Continue For
                End If
                Dim astrClipboardColumns() As String = strClipboardRow.Split(vbTab)
                For i_column As Integer = 0 To astrClipboardColumns.Length - 1
                    ' Clipboard columns past the grid's last column are dropped. A read-only cell
                    ' is skipped while its clipboard value is still used up, so the following
                    ' values stay in their own columns.
                    If (i_selected_column + i_column) >= DataGrid.ColumnCount Then Continue For
                    dgvCell = DataGrid.Item(i_selected_column + i_column, i_selected_row)
                    If dgvCell.ReadOnly Then
                        Continue For
                    Else
                        ' A cell is written only when it is empty or its current text differs, so
                        ' cells that already show the pasted text are not assigned.
                        ' Convert.ChangeType uses the current culture and throws when the text
                        ' does not fit ValueType, for example "x" into an Integer cell. The paste
                        ' then stops there, and cells written before that keep their new values.
                        If dgvCell.Value Is Nothing OrElse Not String.Equals(dgvCell.Value.ToString, astrClipboardColumns(i_column)) Then
                            dgvCell.Value = Convert.ChangeType(astrClipboardColumns(i_column), dgvCell.ValueType)
                        End If
                    End If
                Next 'i_column
                i_selected_row += 1
            Next 'strClipboardRow
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:DataGridViewPasteData", ex)
        End Try
    End Sub

    ''' <summary>
    '''  Funkce zobrazi otevirací dialog; podle vstupního parametru WhatType se udává, jestli se má 
    ''' vybrat jeden soubor nebo mupltivýběr souborů
    ''' </summary>
    ''' <param name="WhatType">
    ''' Možné hodnoty vstupního parametru jsou 0 (multivýběr) a 1 (jeden soubor)</param>
    ''' <returns>Funkce vrací seznam absolutních názvu vybraných souborů</returns>
    ''' <remarks></remarks>
    Friend Function ShowOpenFileDialogue(ByVal WhatType As Short, Optional ByVal ChangeActiveDirecory As Boolean = True) As List(Of String)
        Dim lstFiles As New List(Of String)
        Dim odOpenDialogue As OpenFileDialog = Nothing
        Try
            odOpenDialogue = New OpenFileDialog
            With odOpenDialogue
                ' Multiselect starts False, so a WhatType other than 0 or 1 gives a single-file
                ' dialog with no title and no filter set.
                .Multiselect = False
                If WhatType = 0 Then
                    .Title = UpdateLanguageOfTextItem("open_title_0")
                    .Multiselect = True
                    .Filter = UpdateLanguageOfTextItem("open_filter_0")
                ElseIf WhatType = 1 Then
                    .Title = UpdateLanguageOfTextItem("open_title_1")
                    .Multiselect = False
                    .Filter = UpdateLanguageOfTextItem("open_filter_1")
                End If
                .FilterIndex = 1
                .CheckFileExists = True
                ' Every call restarts from the host's ActiveDirectory, or from the Personal folder
                ' when that is empty, and overwrites the shared strApplicationPath with it,
                ' whatever value it held before.
                strApplicationPath = sellaTiaService.ActiveDirectory
                If strApplicationPath.Length < 1 Then
                    strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                End If
                .InitialDirectory = strApplicationPath
            End With
            If odOpenDialogue.ShowDialog = DialogResult.OK Then
                ' With several files, FileNames holds all of them. FileName alone is used when
                ' that array is empty or when multiselection is off.
                If odOpenDialogue.Multiselect Then
                    If odOpenDialogue.FileNames.Count > 0 Then
                        For i As Integer = 0 To odOpenDialogue.FileNames.Count - 1
                            lstFiles.Add(odOpenDialogue.FileNames(i))
                        Next 'i
                    Else
                        lstFiles.Add(odOpenDialogue.FileName)
                    End If
                Else
                    lstFiles.Add(odOpenDialogue.FileName)
                End If
                ' With several files, FileName is the first of them, so its folder becomes the
                ' host's ActiveDirectory. Cancel leaves the list empty and the folders unchanged.
                ' After an exception, the error is logged and whatever files were collected by
                ' then are returned.
                If ChangeActiveDirecory Then
                    strApplicationPath = My.Computer.FileSystem.GetFileInfo(odOpenDialogue.FileName).DirectoryName
                    sellaTiaService.ActiveDirectory = strApplicationPath
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:ShowOpenFileDialogue", ex)
        Finally
            ' Disposal sits in Finally, so the dialog is released on OK, on cancel and on errors
            ' alike.
            If odOpenDialogue IsNot Nothing Then odOpenDialogue.Dispose()
        End Try
        Return lstFiles
    End Function

    ''' <summary>
    ''' Funkce vrací vybrané jméno souboru v závislosti na vstupní úloze
    ''' </summary>
    ''' <param name="WhatType">Možné hodnoty parametru WhatType jsou 0, 1, 2 a 3</param>
    ''' <returns>Funkce vrací absolutní jméno vybraného souboru</returns>
    ''' <remarks></remarks>
    Friend Function ShowSaveFileDialogue(ByVal WhatType As Short, Optional ByVal strFileName As String = "", Optional ByVal ChangeActiveDirecory As Boolean = True) As String
        Dim objSaveFileDialog As SaveFileDialog = Nothing
        Try
            objSaveFileDialog = New SaveFileDialog
            With objSaveFileDialog
                .Title = UpdateLanguageOfTextItem("save_title")
                ' WhatType 0 to 3 each pick their own translated filter. Any other value leaves
                ' the filter empty, while the title, folder and suggested name are still set.
                If WhatType = 0 Then
                    .Filter = UpdateLanguageOfTextItem("save_filter_0")
                ElseIf WhatType = 1 Then
                    .Filter = UpdateLanguageOfTextItem("save_filter_1")
                ElseIf WhatType = 2 Then
                    .Filter = UpdateLanguageOfTextItem("save_filter_2")
                ElseIf WhatType = 3 Then
                    .Filter = UpdateLanguageOfTextItem("save_filter_3")
                End If
                .FilterIndex = 1
                .CheckFileExists = False
                strApplicationPath = sellaTiaService.ActiveDirectory
                If strApplicationPath.Length < 1 Then
                    strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                End If
                .InitialDirectory = strApplicationPath
                ' The incoming strFileName is only the suggested name. OK returns the chosen full
                ' path and Cancel returns String.Empty. After an exception, strFileName is
                ' returned as it stood at that moment, either the suggestion or the chosen path.
                .FileName = strFileName
            End With
            If objSaveFileDialog.ShowDialog = DialogResult.OK Then
                strFileName = objSaveFileDialog.FileName
                If ChangeActiveDirecory Then
                    strApplicationPath = My.Computer.FileSystem.GetFileInfo(strFileName).DirectoryName
                    sellaTiaService.ActiveDirectory = strApplicationPath
                End If
            Else
                strFileName = String.Empty
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:ShowOpenFileDialogue", ex)
        Finally
            If objSaveFileDialog IsNot Nothing Then objSaveFileDialog.Dispose()
        End Try
        Return strFileName
    End Function

    ''' <summary>
    '''   Funkce zobrazuje dialog pro výběr adresáře a 
    ''' v případě, že uživatel provede jeho výběr, vrací tuto hodnotu 
    ''' v opačném případě vrací prázdný string
    ''' </summary>
    ''' <returns>Vrací název vybraného adresáře</returns>
    ''' <remarks></remarks>
    Friend Function ShowFolderBrowserDialog(ByVal strTitle As String) As String
        Dim strDirectory As String = String.Empty
        Dim fbdFolderDialog As FolderBrowserDialog = Nothing
        Try
            fbdFolderDialog = New FolderBrowserDialog
            With fbdFolderDialog
                .Description = strTitle
                .RootFolder = Environment.SpecialFolder.MyComputer
                ' The start folder is the project file's folder when the host has a project name;
                ' otherwise strApplicationPath keeps its last value. If that folder does not
                ' exist, the host's ActiveDirectory is taken without a check, and only an empty
                ' value falls back to the Personal folder.
                If sellaTiaService.GetProjectName.Length > 0 Then
                    strApplicationPath = My.Computer.FileSystem.GetFileInfo(sellaTiaService.GetProjectName).DirectoryName
                End If
                If Not My.Computer.FileSystem.DirectoryExists(strApplicationPath) Then
                    strApplicationPath = sellaTiaService.ActiveDirectory
                End If
                If strApplicationPath.Length < 1 Then
                    strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                End If
                .SelectedPath = strApplicationPath
            End With
            ' Unlike the file dialogs, this one has no option to keep the active directory: OK
            ' always stores the chosen folder in strApplicationPath and in the host's
            ' ActiveDirectory. Cancel returns String.Empty and changes nothing.
            If fbdFolderDialog.ShowDialog = DialogResult.OK Then
                strDirectory = fbdFolderDialog.SelectedPath
                strApplicationPath = strDirectory
                sellaTiaService.ActiveDirectory = strApplicationPath
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:ShowFolderBrowserDialog", ex)
        Finally
            If fbdFolderDialog IsNot Nothing Then fbdFolderDialog.Dispose()
        End Try
        Return strDirectory
    End Function

    ''' <summary>
    ''' Accepts either a table name or the matching plug-in command name, in four branches of the
    ''' same shape. An open form of the right type is reused; otherwise a new one is shown, owned by
    ''' the host's main window. feature_index is a position in the table's Features list, and -1
    ''' only opens the form. A position out of range throws and is logged, and an unknown name does
    ''' nothing.
    ''' </summary>
    Friend Sub ShowDialogueOfObject(ByVal what_to_show As String, Optional ByVal feature_index As Integer = -1)
        Try
            Dim bFindInVisibleFormAndShowIt As Boolean = False
            Select Case what_to_show
                Case "k_uzel", "PlugIn_OBVEBEX_KANAL_Nodes"
                    ' Only the first open form of the type is used, and with feature_index -1 it
                    ' is neither shown nor activated again. The flag then stops a second form from
                    ' being created.
                    For Each frmNodes As sellaTiaObvebexUzel In Application.OpenForms.OfType(Of sellaTiaObvebexUzel)()
                        If feature_index > -1 Then
                            If sellaTiaObvebexMain.AccelerateDialogueLoad Then
                                frmNodes.AccelerateDialogueLoad(sellaTiaService.Table("k_uzel").Features(feature_index).sellaTiaID)
                            End If
                            frmNodes.ShowFeature(sellaTiaService.Table("k_uzel").Features(feature_index).sellaTiaID)
                        End If
                        bFindInVisibleFormAndShowIt = True
                        Exit For
                    Next 'frmNodes
                    If Not bFindInVisibleFormAndShowIt Then
                        Dim frmNodes As New sellaTiaObvebexUzel
                        If feature_index > -1 Then
                            If sellaTiaObvebexMain.AccelerateDialogueLoad Then
                                frmNodes.AccelerateDialogueLoad(sellaTiaService.Table("k_uzel").Features(feature_index).sellaTiaID)
                            End If
                            ' In this branch and the three below, AccelerateDialogueLoad runs
                            ' before Show and ShowFeature runs after it, so the feature is picked
                            ' on a form that is already loaded. Keep that order when changing any
                            ' one of the branches.
                            frmNodes.Show(sellaTiaService.GetMainForm)
                            frmNodes.ShowFeature(sellaTiaService.Table("k_uzel").Features(feature_index).sellaTiaID)
                        Else
                            frmNodes.Show(sellaTiaService.GetMainForm)
                        End If
                    End If
                ' Same steps as the k_uzel branch, with k_usek features and sellaTiaObvebexUsek
                ' forms.
                Case "k_usek", "PlugIn_OBVEBEX_KANAL_Lines"
                    For Each frmLines As sellaTiaObvebexUsek In Application.OpenForms.OfType(Of sellaTiaObvebexUsek)()
                        If feature_index > -1 Then
                            If sellaTiaObvebexMain.AccelerateDialogueLoad Then
                                frmLines.AccelerateDialogueLoad(sellaTiaService.Table("k_usek").Features(feature_index).sellaTiaID)
                            End If
                            frmLines.ShowFeature(sellaTiaService.Table("k_usek").Features(feature_index).sellaTiaID)
                        End If
                        bFindInVisibleFormAndShowIt = True
                        Exit For
                    Next 'frmLines
                    If Not bFindInVisibleFormAndShowIt Then
                        Dim frmLines As New sellaTiaObvebexUsek
                        If feature_index > -1 Then
                            If sellaTiaObvebexMain.AccelerateDialogueLoad Then
                                frmLines.AccelerateDialogueLoad(sellaTiaService.Table("k_usek").Features(feature_index).sellaTiaID)
                            End If
                            frmLines.Show(sellaTiaService.GetMainForm)
                            frmLines.ShowFeature(sellaTiaService.Table("k_usek").Features(feature_index).sellaTiaID)
                        Else
                            frmLines.Show(sellaTiaService.GetMainForm)
                        End If
                    End If
                ' Same steps as the k_uzel branch, with k_cerpadlo features and
                ' sellaTiaObvebexObjektCS forms.
                Case "k_cerpadlo", "PlugIn_OBVEBEX_KANAL_Pumps"
                    For Each frmCS As sellaTiaObvebexObjektCS In Application.OpenForms.OfType(Of sellaTiaObvebexObjektCS)()
                        If feature_index > -1 Then
                            If sellaTiaObvebexMain.AccelerateDialogueLoad Then
                                frmCS.AccelerateDialogueLoad(sellaTiaService.Table("k_cerpadlo").Features(feature_index).sellaTiaID)
                            End If
                            frmCS.ShowFeature(sellaTiaService.Table("k_cerpadlo").Features(feature_index).sellaTiaID)
                        End If
                        bFindInVisibleFormAndShowIt = True
                        Exit For
                    Next 'frmCS
                    If Not bFindInVisibleFormAndShowIt Then
                        Dim frmCS As New sellaTiaObvebexObjektCS
                        If feature_index > -1 Then
                            If sellaTiaObvebexMain.AccelerateDialogueLoad Then
                                frmCS.AccelerateDialogueLoad(sellaTiaService.Table("k_cerpadlo").Features(feature_index).sellaTiaID)
                            End If
                            frmCS.Show(sellaTiaService.GetMainForm)
                            frmCS.ShowFeature(sellaTiaService.Table("k_cerpadlo").Features(feature_index).sellaTiaID)
                        Else
                            frmCS.Show(sellaTiaService.GetMainForm)
                        End If
                    End If
                ' Same steps as the k_uzel branch, with k_preliv features and
                ' sellaTiaObvebexObjektOK forms.
                Case "k_preliv", "PlugIn_OBVEBEX_KANAL_Weirs"
                    For Each frmOK As sellaTiaObvebexObjektOK In Application.OpenForms.OfType(Of sellaTiaObvebexObjektOK)()
                        If feature_index > -1 Then
                            If sellaTiaObvebexMain.AccelerateDialogueLoad Then
                                frmOK.AccelerateDialogueLoad(sellaTiaService.Table("k_preliv").Features(feature_index).sellaTiaID)
                            End If
                            frmOK.ShowFeature(sellaTiaService.Table("k_preliv").Features(feature_index).sellaTiaID)
                        End If
                        bFindInVisibleFormAndShowIt = True
                        Exit For
                    Next 'frmOK
                    If Not bFindInVisibleFormAndShowIt Then
                        Dim frmOK As New sellaTiaObvebexObjektOK
                        If feature_index > -1 Then
                            If sellaTiaObvebexMain.AccelerateDialogueLoad Then
                                frmOK.AccelerateDialogueLoad(sellaTiaService.Table("k_preliv").Features(feature_index).sellaTiaID)
                            End If
                            frmOK.Show(sellaTiaService.GetMainForm)
                            frmOK.ShowFeature(sellaTiaService.Table("k_preliv").Features(feature_index).sellaTiaID)
                        Else
                            frmOK.Show(sellaTiaService.GetMainForm)
                        End If
                    End If
            End Select
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:ShowDialogueOfObject", ex)
        End Try
    End Sub

    ''' <summary>
    ''' LongProfVersion picks one form class: 5 refreshes every open sellaTiaObvebexLongProf and 6
    ''' every open sellaTiaObvebexLongProfDLL. Forms of the other class stay as they are, and any
    ''' other value refreshes nothing.
    ''' </summary>
    Friend Sub RefreshAllLongProfForms()
        Try
            If LongProfVersion = 5 Then
                For Each frmObvebexLongProf As sellaTiaObvebexLongProf In Application.OpenForms.OfType(Of sellaTiaObvebexLongProf)()
                    frmObvebexLongProf.RefreshData()
                Next 'frmObvebexLongProf
            ElseIf LongProfVersion = 6 Then
                For Each frmObvebexLongProf As sellaTiaObvebexLongProfDLL In Application.OpenForms.OfType(Of sellaTiaObvebexLongProfDLL)()
                    frmObvebexLongProf.RefreshData()
                Next 'frmObvebexLongProf
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:RefreshAllLongProfForms", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes only table names, unlike ShowDialogueOfObject, which also accepts plug-in command
    ''' names. Every open form of the matching type is refreshed, not just the first. There is no
    ''' Try block, so an exception from RefreshFeatureData reaches the caller.
    ''' </summary>
    Friend Sub RefreshDialogueOfObject(ByVal table_name As String, ByVal feature_name As String)
        Select Case table_name
            Case "k_uzel"
                For Each frmNodes As sellaTiaObvebexUzel In Application.OpenForms.OfType(Of sellaTiaObvebexUzel)()
                    frmNodes.RefreshFeatureData(feature_name)
                Next 'frmNodes
            Case "k_usek"
                For Each frmPipe As sellaTiaObvebexUsek In Application.OpenForms.OfType(Of sellaTiaObvebexUsek)()
                    frmPipe.RefreshFeatureData(feature_name)
                Next 'frmPipe
            Case "k_cerpadlo"
                For Each frmCS As sellaTiaObvebexObjektCS In Application.OpenForms.OfType(Of sellaTiaObvebexObjektCS)()
                    frmCS.RefreshFeatureData(feature_name)
                Next 'frmCS
            Case "k_preliv"
                For Each frmOK As sellaTiaObvebexObjektOK In Application.OpenForms.OfType(Of sellaTiaObvebexObjektOK)()
                    frmOK.RefreshFeatureData(feature_name)
                Next 'frmOK
        End Select
    End Sub

    ''' <summary>
    ''' Cuts the line feature into pieces of length distance, starting from its upstream end, with
    ''' one new node at each cut. Each pass turns the first distance along usek into a new k_usek
    ''' feature, puts a new k_uzel node at its end and lets usek keep the rest. usek thus ends as
    ''' the last, shortest piece, still connected to the original downstream node. New nodes get
    ''' interpolated invert and terrain levels; new pieces get a length and a slope.
    ''' </summary>
    Public Sub CutPipeInDistanceByInsertingNewNodes(ByRef usek As IFeature, ByVal distance As Double)
        Try
            Dim original_usek_length As Double = sellaTiaObvebexMath.LengthOfPolyline(usek.GraphicObject.Vertexes)
            ' Nothing changes when distance is not below the feature's length. A distance of 0
            ' makes pocet infinite and CInt throw OverflowException, which is logged before
            ' anything is cut.
            If original_usek_length > distance Then
                Dim tableUsek As IFeatureTable = sellaTiaService.Table("k_usek")
                Dim tableNode As IFeatureTable = sellaTiaService.Table("k_uzel")
                Dim pocet As Double = original_usek_length / distance
                ' CInt rounds to the nearest value, half to even, so the decrement keeps it
                ' below pocet. Example: 35 / 10 = 3.5 rounds to 4, which is above 3.5, so 3
                ' cuts are made and a 5-long piece is left.
                Dim no_cut_of_last As Integer = CInt(pocet)
                ' When the length is an exact multiple of distance, the rounded value equals pocet
                ' and is lowered as well. Example: 30 / 10 = 3 gives 2 cuts and three pieces 10
                ' long.
                If no_cut_of_last >= pocet Then
                    no_cut_of_last -= 1
                End If
                ' Level values equal to Integer.MaxValue mean the value is not set, and count as 0
                ' here. subslope is the pipe's level drop per unit length: upstream 101.0,
                ' downstream 100.0 and length 50 give 0.02. sursubslope below does the same with
                ' the terrain levels of the two end nodes.
                Dim original_spad As Double = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(usek, False)
                If original_spad = CDbl(Integer.MaxValue) Then original_spad = 0
                Dim original_invert As Double = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(usek, False)
                If original_invert = CDbl(Integer.MaxValue) Then original_invert = 0
                Dim subslope As Double = (original_spad - original_invert) / original_usek_length
                original_spad = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeUpstreamNode(usek))
                If original_spad = CDbl(Integer.MaxValue) Then original_spad = 0
                original_invert = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeDownstreamNode(usek))
                If original_invert = CDbl(Integer.MaxValue) Then original_invert = 0
                Dim sursubslope As Double = (original_spad - original_invert) / original_usek_length
                ' From here the two variables are reused as start values: original_invert holds
                ' the pipe's upstream level and original_spad the upstream node's terrain level.
                ' Both are read again without mapping Integer.MaxValue to 0, and the loop tests
                ' them for that value.
                original_invert = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(usek, False)
                original_spad = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeUpstreamNode(usek))
                ' The upstream node is read again on every pass, since the previous pass moved
                ' usek's start to the node it created. Each new node therefore takes its
                ' attributes from the node made just before it.
                For counter As Integer = 1 To no_cut_of_last
                    Dim copy_list As List(Of unEdPoint) = sellaTiaObvebexMain.GetHardCopyOfListOfVertexes(usek.GraphicObject.Vertexes)
                    Dim existing_upstream_node As IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(usek)

                    Dim index As Integer = -1
                    ' The point lies distance along the current feature.
                    ' DivideListOfVertexesIntoTwo splits the copied vertexes there into usek_A,
                    ' which becomes the new piece, and usek_B, which usek keeps.
                    Dim new_node_point As unEdPoint = sellaTiaObvebexMath.PointOnPolylineFromDistance(copy_list, distance, index, False)

                    Dim usek_A As New List(Of unEdPoint)
                    Dim usek_B As New List(Of unEdPoint)
                    sellaTiaObvebexMath.DivideListOfVertexesIntoTwo(copy_list, new_node_point, usek_A, usek_B)

                    Dim new_node_list As New List(Of unEdPoint)
                    new_node_list.Add(new_node_point)
                    Dim go As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.Point, new_node_list)
                    Dim new_node As IFeature = objFactory.GetNewFeature(go)
                    tableNode.FeatureAdd(new_node)
                    ' If the factory returns Nothing, the pass is skipped and usek keeps its
                    ' geometry, so the next pass tries the same first cut while counter, which is
                    ' used for the levels, still advances.
                    If new_node Is Nothing Then Continue For
                    ' The new node is first copied from the current upstream node and only then
                    ' given the cut point as its vertex.
                    new_node.Copy(existing_upstream_node)
                    sellaTiaObvebexMath.SetValueOfGraphicObjectVertexes(new_node_list, new_node, True)

                    Dim new_usek_go As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, usek_A)
                    Dim new_usek As IFeature = objFactory.GetNewFeature(new_usek_go)
                    tableUsek.FeatureAdd(new_usek)
                    If new_usek Is Nothing Then Continue For
                    ' The new piece is copied from usek and then reconnected, from the current
                    ' upstream node to the new node. usek keeps its ToConnection, so its
                    ' downstream end does not move.
                    new_usek.Copy(usek)
                    new_usek.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", existing_upstream_node.sellaTiaID)
                    new_usek.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", new_node.sellaTiaID)
                    sellaTiaObvebexMath.SetValueOfGraphicObjectVertexes(usek_A, new_usek, True)

                    usek.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", new_node.sellaTiaID)
                    sellaTiaObvebexMath.SetValueOfGraphicObjectVertexes(usek_B, usek, True)

                    'mnohdy pri rozdeleni usku jsou neplatne spadove kóty
                    '??? CHTELO BY TO HLEDAT I VYSKOVE KÓTY NA PRUBEZICH SUSEDNICH USEKU ???

                    pocet = original_invert - counter * distance * subslope 'mame prvni usek a druhy usek (usek_A ma délku distance a usek_B menší)
                    ' The cut made on pass counter lies counter times distance from the original
                    ' upstream end. Example: an upstream level of 101.0, subslope 0.02 and
                    ' distance 10 give inverts of 100.8 and 100.6 for the first two nodes. When
                    ' the pipe's upstream level was unset, the node gets Integer.MaxValue instead
                    ' of a value. Terrain below follows the same rule, using sursubslope.
                    If original_invert = CDbl(Integer.MaxValue) Then pocet = Integer.MaxValue
                    sellaTiaObvebexAttributes.SetNodeInvertLevel(new_node, pocet)
                    pocet = original_spad - counter * distance * sursubslope
                    If original_spad = CDbl(Integer.MaxValue) Then pocet = Integer.MaxValue
                    sellaTiaObvebexAttributes.SetNodeTerrainLevel(new_node, pocet)

                    ' The new piece gets length distance and a slope of 1000 times subslope (0.02
                    ' gives 20), and both its end levels are set to the unset marker
                    ' Integer.MaxValue.
                    sellaTiaObvebexAttributes.SetPipeLength(new_usek, distance)
                    sellaTiaObvebexAttributes.SetPipeSlope(new_usek, 1000 * subslope)
                    sellaTiaObvebexAttributes.SetPipeUpstreamLevel(new_usek, Integer.MaxValue)
                    sellaTiaObvebexAttributes.SetPipeDownstreamLevel(new_usek, Integer.MaxValue)

                    ' usek's length is measured again from its shortened geometry, and its slope
                    ' gets the same 1000 times subslope. Its end levels are not touched here.
                    pocet = sellaTiaObvebexMath.LengthOfPolyline(usek.GraphicObject.Vertexes)
                    sellaTiaObvebexAttributes.SetPipeLength(usek, pocet)
                    sellaTiaObvebexAttributes.SetPipeSlope(usek, 1000 * subslope)
                Next 'counter
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:CutPipeInDistanceByInsertingNewNodes", ex)
        End Try
    End Sub

    ''' <summary>
    ''' PŘEKRÁJÍ USEK PŘÍMKAMI KOLMÝMI K OSE USKU V BODĚ UZLU
    ''' </summary>
    ''' <param name="ListOfNodes">SEZNAM UZLU PRO PROJEKCI DO ÚSEKU</param>
    ''' <param name="usek">USEK URCENÝ K PROJEKCI UZLU</param>
    ''' <remarks></remarks>
    Public Sub CutPipesByNodesInVertexes(ByRef usek As IFeature, ByRef ListOfNodes As List(Of IFeature), ByRef sTableUsek As IFeatureTable, ByVal boolCreateNewNodeInVertex As Boolean, Optional ByVal min_vertexes_distance As Single = 0)
        Try
            Dim upstream_node As IFeature = Nothing
            Dim downstream_node As IFeature = Nothing
            Dim copy_list As List(Of unEdPoint) = Nothing
            Dim index As Integer = 0
            Dim index_node As Integer = 0
            ' Tolerance for matching a node to a vertex: a node counts only when its first vertex
            ' is closer than this to the vertex, in the units of the coordinates.
            Dim delta As Single = 0.01

            Dim bool_downstream_node_is_new As Boolean = False

            ' Each pass cuts usek at one interior vertex, hands the upstream part to a new feature
            ' and keeps the rest. The cut index is at least 1, so usek loses at least one vertex
            ' per pass, and the loop ends at two vertexes at the latest. It also ends on the first
            ' pass that finds no vertex or no node to cut at.
            Do Until usek.GraphicObject.Vertexes.Count <= 2
                upstream_node = sellaTiaObvebexAttributes.GetPipeUpstreamNode(usek)
                copy_list = sellaTiaObvebexMain.GetHardCopyOfListOfVertexes(usek.GraphicObject.Vertexes)
                downstream_node = Nothing
                bool_downstream_node_is_new = False
                ' With a nonzero min_vertexes_distance, the cut goes at the first interior vertex
                ' that is far enough from a neighbour. An existing node within delta is used if
                ' there is one; otherwise a new node is copied from the upstream node. When no
                ' vertex qualifies, index is -1 and the loop ends.
                If boolCreateNewNodeInVertex AndAlso min_vertexes_distance <> 0.0 Then
                    'for crossing with IKS and utilities, only on such vertexes as have distance great than pre-defined min_vertexes_distance can be create junction
                    'otherwise on vertexes with distance less than min_vertexes_distance select first closest node for cut
                    index = GetFirsIndexOfVertexWithMinDistanceToNeigbours(copy_list, min_vertexes_distance)
                    If index > -1 Then
                        index_node = GetIndexOfNodeNearVertex(copy_list.Item(index), ListOfNodes, delta)
                        If index_node > -1 Then
                            downstream_node = ListOfNodes.Item(index_node)
                        Else
                            downstream_node = CreateNewNodeInVertex(copy_list.Item(index), upstream_node)
                            bool_downstream_node_is_new = True
                        End If
                    End If
                ElseIf boolCreateNewNodeInVertex AndAlso min_vertexes_distance = 0.0 Then
                    'for shortest pipe sorb computatiom with groundwater pipes
                    'always createjunction on first intermediate vertex
                    index = GetFirstIndexOfVertexNearNode(copy_list, ListOfNodes, delta, downstream_node)
                    If index < 0 Then
                        'no existing node found
                        index = 1
                        downstream_node = CreateNewNodeInVertex(copy_list.Item(index), upstream_node)
                        bool_downstream_node_is_new = True
                    End If
                Else
                    'GET ANY NODE NEAR PIPE VERTEXES
                    index = GetFirstIndexOfVertexNearNode(copy_list, ListOfNodes, delta, downstream_node)
                End If

                ' A cut needs both a vertex and a node. A new node that came back as Nothing ends
                ' the loop here.
                If index > -1 AndAlso downstream_node IsNot Nothing Then
                    Internal_CutPipeByExistingNodeInVertexe(usek, sTableUsek, _
                                                            copy_list, index, _
                                                            upstream_node, downstream_node, bool_downstream_node_is_new)
                Else
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:CutPipesByNodesInVertexes", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Scans only interior vertexes, 1 to Count - 2, so a line with fewer than three vertexes gives
    ''' -1. On a match, the node is returned through the ByRef argument. With no match, node keeps
    ''' the value it had, which the caller sets to Nothing beforehand.
    ''' </summary>
    Private Function GetFirstIndexOfVertexNearNode(ByVal ListOfVertexes As List(Of unEdPoint), ByVal ListOfNodes As List(Of IFeature), ByVal delta As Single, ByRef node As IFeature) As Integer
        Dim index_of_vertex_w_node_or_pipe As Integer = -1
        Dim index_of_node As Integer = 0
        For i As Integer = 1 To ListOfVertexes.Count - 2
            index_of_node = sellaTiaObvebexMain.GetIndexOfNodeNearVertex(ListOfVertexes.Item(i), ListOfNodes, delta)
            If index_of_node > -1 Then
                index_of_vertex_w_node_or_pipe = i
                node = ListOfNodes.Item(index_of_node)
                Exit For
            End If
        Next 'i
        Return index_of_vertex_w_node_or_pipe
    End Function

    ''' <summary>
    ''' Linear search over all nodes that returns the first whose first vertex is closer than delta,
    ''' or -1 if there is none. When several nodes are within reach, list order decides.
    ''' </summary>
    Private Function GetIndexOfNodeNearVertex(ByVal vertex As unEdPoint, ByVal ListOfNodes As List(Of IFeature), ByVal delta As Single) As Integer
        Dim index_of_node As Integer = -1
        For i As Integer = 0 To ListOfNodes.Count - 1
            If sellaTiaObvebexMath.PointToPointDistance(vertex, ListOfNodes.Item(i).GraphicObject.Vertexes.Item(0), False) < delta Then
                index_of_node = i
                Exit For
            End If
        Next 'i
        Return index_of_node
    End Function

    ''' <summary>
    ''' Returns the first interior vertex whose distance to either neighbour exceeds
    ''' min_vertexes_distance, or -1. Example with vertexes at x = 0, 0.5, 5 and 5.3 and a minimum
    ''' of 1: vertex 1 is only 0.5 from vertex 0 but 4.5 from vertex 2, so index 1 is returned.
    ''' </summary>
    Private Function GetFirsIndexOfVertexWithMinDistanceToNeigbours(ByVal ListOfVertexes As List(Of unEdPoint), ByVal min_vertexes_distance As Single) As Integer
        Dim index_of_vertex As Integer = -1
        For i As Integer = 1 To ListOfVertexes.Count - 2
            If sellaTiaObvebexMath.PointToPointDistance(ListOfVertexes.Item(i), ListOfVertexes.Item(i - 1), False) > min_vertexes_distance Then
                index_of_vertex = i
                Exit For
            ElseIf sellaTiaObvebexMath.PointToPointDistance(ListOfVertexes.Item(i), ListOfVertexes.Item(i + 1), False) > min_vertexes_distance Then
                index_of_vertex = i
                Exit For
            End If
        Next
        Return index_of_vertex
    End Function

    ''' <summary>
    ''' Adds a node at the vertex to k_uzel and copies node_to_copy into it. A nonzero Z becomes the
    ''' invert level and Z + 2 the terrain level, for example 245.3 and 247.3. A Z of exactly 0
    ''' counts as missing, and both levels get Integer.MaxValue. Returns Nothing when the factory
    ''' does, and callers test for that.
    ''' </summary>
    Private Function CreateNewNodeInVertex(ByVal vertex As unEdPoint, ByVal node_to_copy As IFeature) As IFeature
        Dim vertexes As New List(Of unEdPoint)
        vertexes.Add(vertex)
        Dim new_node_go As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.Point, vertexes)
        Dim new_node As IFeature = objFactory.GetNewFeature(new_node_go)
        sellaTiaService.Table("k_uzel").FeatureAdd(new_node)
        If new_node IsNot Nothing Then
            new_node.Copy(node_to_copy)
            If vertex.Z <> 0.0 Then
                sellaTiaObvebexAttributes.SetNodeInvertLevel(new_node, vertex.Z)
                sellaTiaObvebexAttributes.SetNodeTerrainLevel(new_node, vertex.Z + 2)
            Else
                sellaTiaObvebexAttributes.SetNodeInvertLevel(new_node, Integer.MaxValue)
                sellaTiaObvebexAttributes.SetNodeTerrainLevel(new_node, Integer.MaxValue)
            End If
            sellaTiaObvebexMath.SetValueOfGraphicObjectVertexes(vertexes, new_node, True)
        End If
        Return new_node
    End Function

    Private Sub Internal_CutPipeByExistingNodeInVertexe(ByRef usek As IFeature, ByRef sTableUsek As IFeatureTable, _
                                                 ByVal ListOfVertexes As List(Of unEdPoint), ByVal vertex_index As Integer, _
                                                 ByVal upstream_node As IFeature, ByVal downstream_node As IFeature, _
                                                 ByVal boolDownstreamNodeIsNew As Boolean)
        ' The cut vertex goes into both lists, so the two pieces meet there. Example: five
        ' vertexes cut at index 2 give usek_up 0, 1, 2 and usek_down 2, 3, 4.
        Dim usek_up As New List(Of unEdPoint)
        Dim usek_down As New List(Of unEdPoint)
        For i As Integer = 0 To ListOfVertexes.Count - 1
            If i < vertex_index Then
                usek_up.Add(ListOfVertexes.Item(i))
            ElseIf i = vertex_index Then
                usek_up.Add(ListOfVertexes.Item(i))
                usek_down.Add(ListOfVertexes.Item(i))
            Else
                usek_down.Add(ListOfVertexes.Item(i))
            End If
        Next 'i
        ' The upstream piece becomes a new feature in sTableUsek, copied from usek and connected
        ' from upstream_node to downstream_node. usek keeps the downstream piece and its
        ' ToConnection, and now starts at downstream_node.
        Dim go_up_usek As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, usek_up)
        Dim up_usek As IFeature = objFactory.GetNewFeature(go_up_usek)
        sTableUsek.FeatureAdd(up_usek)
        If up_usek IsNot Nothing Then
            Dim spad_horni_konec_usek_up As Double = 0.0
            Dim spad_dolni_konec_usek_down As Double = 0.0
            Dim sub_slope As Double = 0.0

            up_usek.Copy(usek)
            up_usek.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", upstream_node.sellaTiaID)
            up_usek.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", downstream_node.sellaTiaID)
            sellaTiaObvebexMath.SetValueOfGraphicObjectVertexes(usek_up, up_usek, True)

            ' The levels at the cut, which are the new feature's downstream level and usek's
            ' upstream level, are set to the unset marker. The outer ends keep their levels.
            sellaTiaObvebexAttributes.SetPipeDownstreamLevel(up_usek, CDbl(Integer.MaxValue))

            usek.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", downstream_node.sellaTiaID)
            sellaTiaObvebexMath.SetValueOfGraphicObjectVertexes(usek_down, usek, True)
            sellaTiaObvebexAttributes.SetPipeUpstreamLevel(usek, CDbl(Integer.MaxValue))

            ' Lengths are measured from the two vertex lists and stored before the level
            ' interpolation, which reads them back through GetPipeLength.
            Dim new_length As Double = sellaTiaObvebexMath.LengthOfPolyline(usek_up)
            sellaTiaObvebexAttributes.SetPipeLength(up_usek, new_length)
            new_length = sellaTiaObvebexMath.LengthOfPolyline(usek_down)
            sellaTiaObvebexAttributes.SetPipeLength(usek, new_length)

            ' Only for a node created for this cut, its invert is interpolated between the outer
            ' pipe levels by the length up to the cut. Example: an upstream level of 101.0, a
            ' downstream level of 100.0 and pieces 30 and 20 long give 0.02 per unit and an invert
            ' of 100.4. The invert is written only when the node's current one is unset or 0.
            If boolDownstreamNodeIsNew Then
                spad_horni_konec_usek_up = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(up_usek, False)
                spad_dolni_konec_usek_down = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(usek, False)
                new_length = sellaTiaObvebexAttributes.GetPipeLength(up_usek, False) + sellaTiaObvebexAttributes.GetPipeLength(usek, False)
                sub_slope = (spad_horni_konec_usek_up - spad_dolni_konec_usek_down) / new_length
                new_length = sellaTiaObvebexAttributes.GetPipeLength(up_usek, False)
                Dim invert_probable_of_downstream_node As Double = spad_horni_konec_usek_up - new_length * sub_slope
                'Pokud se stoka a jeji uzel rozdeli, tak zjisti, zda muze puvodni uzel mit invert_probable = vypoctenemu podle rozdeleni stoky
                '?? JE PODLE ME TREBA SKONTROLOVAT I POTRUBI A JEHO PRUBEH
                Dim bottom_level_of_original_downstream_node As Double = sellaTiaObvebexAttributes.GetNodeInvertLevel(downstream_node)
                If bottom_level_of_original_downstream_node = CDbl(Integer.MaxValue) OrElse bottom_level_of_original_downstream_node = 0 Then
                    sellaTiaObvebexAttributes.SetNodeInvertLevel(downstream_node, invert_probable_of_downstream_node)
                End If

                ' Terrain is interpolated the same way from the terrain levels of the outer end
                ' nodes. It is written whether or not the node already has a terrain level.
                spad_horni_konec_usek_up = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeUpstreamNode(up_usek))
                spad_dolni_konec_usek_down = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeDownstreamNode(usek))
                new_length = sellaTiaObvebexAttributes.GetPipeLength(up_usek, False) + sellaTiaObvebexAttributes.GetPipeLength(usek, False)
                sub_slope = (spad_horni_konec_usek_up - spad_dolni_konec_usek_down) / new_length
                new_length = sellaTiaObvebexAttributes.GetPipeLength(up_usek, False)
                Dim terrain_probable_of_downstream_node As Double = spad_horni_konec_usek_up - new_length * sub_slope
                'Pokud se stoka a jeji uzel rozdeli, tak zjisti, zda muze puvodni uzel mit terrain_probable = vypoctenemu podle rozdeleni stoky
                '?? JE PODLE ME TREBA SKONTROLOVAT I POTRUBI A JEHO PRUBEH
                sellaTiaObvebexAttributes.SetNodeTerrainLevel(downstream_node, terrain_probable_of_downstream_node)
            End If

            ' Each piece's slope is stored as 1000 times the drop between its own two levels per
            ' unit of its length. An end level holding Integer.MaxValue counts as 0 in that
            ' difference.
            spad_horni_konec_usek_up = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(up_usek, False)
            If spad_horni_konec_usek_up = CDbl(Integer.MaxValue) Then
                spad_horni_konec_usek_up = 0
            End If
            spad_dolni_konec_usek_down = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(up_usek, False)
            If spad_dolni_konec_usek_down = CDbl(Integer.MaxValue) Then
                spad_dolni_konec_usek_down = 0
            End If
            new_length = sellaTiaObvebexMath.LengthOfPolyline(usek_up)
            sub_slope = (spad_horni_konec_usek_up - spad_dolni_konec_usek_down) / new_length
            sellaTiaObvebexAttributes.SetPipeSlope(up_usek, 1000 * sub_slope)

            spad_horni_konec_usek_up = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(usek, False)
            If spad_horni_konec_usek_up = CDbl(Integer.MaxValue) Then
                spad_horni_konec_usek_up = 0
            End If
            spad_dolni_konec_usek_down = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(usek, False)
            If spad_dolni_konec_usek_down = CDbl(Integer.MaxValue) Then
                spad_dolni_konec_usek_down = 0
            End If
            new_length = sellaTiaObvebexMath.LengthOfPolyline(usek_down)
            sub_slope = (spad_horni_konec_usek_up - spad_dolni_konec_usek_down) / new_length
            sellaTiaObvebexAttributes.SetPipeSlope(usek, 1000 * sub_slope)
        End If
    End Sub

    ''' <summary>
    ''' funkce prejmenuje objekty podle uzivatelem zvoleneho jmena, 
    ''' na zaver probehne vraceni seznamu puvodnich nazvu objektu,
    ''' aby je rozhrani prave probihajici funkce mohla ulozit a vratit pri prikazu reverse_all()
    ''' </summary>
    ''' <param name="lstFeatures"></param>
    ''' <remarks>
    ''' </remarks>
    Public Sub RenameListOfFeatures(ByVal parent_form As Form, ByRef lstFeatures As List(Of IFeature), ByRef list_of_old_names As List(Of String))
        Try
            ' Redrawing is suspended while the dialog is open. Finally turns it back on and forces
            ' one Redraw, also after a cancel or an error.
            sellaTiaService.GlobalStopRedrawing = True
            Dim frmRename As New unedRename
            frmRename.Name = "unedRename"
            frmRename.ListofFeaturesToRename = lstFeatures
            ' list_of_old_names is replaced only on OK, so after a cancel the caller's list is
            ' left as it was. The form receives the caller's lstFeatures list itself.
            If frmRename.ShowDialog(parent_form) = DialogResult.OK Then
                list_of_old_names = frmRename.ListofOldNames
            End If
            frmRename.Close()
            frmRename.Dispose()
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:RenameListOfFeatures", ex)
        Finally
            sellaTiaService.GlobalStopRedrawing = False
            sellaTiaService.Redraw()
        End Try
    End Sub

    'POUZE ÚSEK V POLOŽCE selection
    Public Sub FillGridBySelectionList_LongProfileTable(ByRef dataGrid As SpreadsheetGear.Windows.Forms.WorkbookView, _
                                                        ByVal ListOfUsek As List(Of IFeature))
        Try
            ' GetLock pairs with ReleaseLock in Finally, so the workbook is released even when
            ' filling fails.
            dataGrid.GetLock()
            If Not ListOfUsek Is Nothing AndAlso ListOfUsek.Count > 0 Then
                ' VB array bounds are upper bounds, so this is Count + 2 rows by 10 columns: two
                ' header rows, then row 2 + i for feature i. Example: three features give rows 0
                ' to 4.
                Dim data(ListOfUsek.Count + 1, 9) As Object
                ' Row 0 holds group titles at columns 0, 3 and 6, and row 1 holds the column
                ' titles. Columns 0 to 2 take the downstream node's ID, invert and terrain; 3 to 5
                ' take the same for the upstream node; 6 to 9 take profile, length, slope and
                ' material.
                data(0, 0) = UpdateLanguageOfTextItem("long_prof_table_0_0")
                data(1, 0) = UpdateLanguageOfTextItem("long_prof_table_1_0")
                data(1, 1) = UpdateLanguageOfTextItem("long_prof_table_1_1")
                data(1, 2) = UpdateLanguageOfTextItem("long_prof_table_1_2")
                data(0, 3) = UpdateLanguageOfTextItem("long_prof_table_0_3")
                data(1, 3) = UpdateLanguageOfTextItem("long_prof_table_1_3")
                data(1, 4) = UpdateLanguageOfTextItem("long_prof_table_1_4")
                data(1, 5) = UpdateLanguageOfTextItem("long_prof_table_1_5")
                data(0, 6) = UpdateLanguageOfTextItem("long_prof_table_0_6")
                data(1, 6) = UpdateLanguageOfTextItem("long_prof_table_1_6")
                data(1, 7) = UpdateLanguageOfTextItem("long_prof_table_1_7")
                data(1, 8) = UpdateLanguageOfTextItem("long_prof_table_1_8")
                data(1, 9) = UpdateLanguageOfTextItem("long_prof_table_1_9")
                Dim dblValue As Double
                Dim thisFeature As IFeature
                For i As Integer = 0 To ListOfUsek.Count - 1
                    thisFeature = sellaTiaObvebexAttributes.GetPipeDownstreamNode(ListOfUsek.Item(i))
                    If Not thisFeature Is Nothing Then
                        data(2 + i, 0) = thisFeature.sellaTiaID
                        dblValue = sellaTiaObvebexAttributes.GetNodeInvertLevel(thisFeature)
                        ' A level equal to Integer.MaxValue is unset and leaves the cell empty. A
                        ' missing node leaves all three cells of its group empty.
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(2 + i, 1) = dblValue
                        End If
                        dblValue = sellaTiaObvebexAttributes.GetNodeTerrainLevel(thisFeature)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(2 + i, 2) = dblValue
                        End If
                    End If
                    thisFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(ListOfUsek.Item(i))
                    If Not thisFeature Is Nothing Then
                        data(2 + i, 3) = thisFeature.sellaTiaID
                        dblValue = sellaTiaObvebexAttributes.GetNodeInvertLevel(thisFeature)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(2 + i, 4) = dblValue
                        End If
                        dblValue = sellaTiaObvebexAttributes.GetNodeTerrainLevel(thisFeature)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(2 + i, 5) = dblValue
                        End If
                    End If
                    ' Only k_usek features have their profile, length, slope and material read.
                    ' Any other table writes its table name in column 6 and the geometric length
                    ' in column 7.
                    If String.Equals(ListOfUsek.Item(i).Parent.Name, "k_usek") Then
                        data(2 + i, 6) = sellaTiaObvebexAttributes.GetPipeProfileName(ListOfUsek.Item(i))
                        dblValue = sellaTiaObvebexAttributes.GetPipeLength(ListOfUsek.Item(i), False)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(2 + i, 7) = dblValue
                        End If
                        dblValue = sellaTiaObvebexAttributes.GetPipeSlope(ListOfUsek.Item(i), False)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(2 + i, 8) = dblValue
                        End If
                        data(2 + i, 9) = sellaTiaObvebexAttributes.GetPipeMaterialName(ListOfUsek.Item(i))
                    Else
                        data(2 + i, 6) = ListOfUsek.Item(i).Parent.Name
                        dblValue = sellaTiaObvebexMath.LengthOfPolyline(ListOfUsek.Item(i).GraphicObject.Vertexes)
                        data(2 + i, 7) = dblValue
                    End If
                Next 'i
                Dim Sheet1 As IWorksheet = dataGrid.ActiveWorksheet
                Sheet1.Name = UpdateLanguageOfTextItem("selection")
                ' The range is sized from the array, so all values go in with one assignment
                ' before the columns are fitted. An empty or Nothing list leaves the sheet
                ' untouched, including its name.
                Dim SheetRange1 As IRange = Sheet1.Cells(0, 0, data.GetLength(0) - 1, data.GetLength(1) - 1)
                SheetRange1.Value = data
                SheetRange1.Columns.AutoFit()
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:FillGridBySelectionList_LongProfileTable", ex)
        Finally
            dataGrid.ReleaseLock()
        End Try
    End Sub

    Public Sub FillGridBySelectionList_StationingAndWaterLevel(ByRef dataGrid As SpreadsheetGear.Windows.Forms.WorkbookView, _
                                                         ByVal ListOfUsek As List(Of IFeature))
        Try
            dataGrid.GetLock()
            If Not ListOfUsek Is Nothing AndAlso ListOfUsek.Count > 0 Then
                ' Count + 2 rows by 9 columns: one title row, row 1 + i for the downstream node of
                ' feature i, and a last row for the upstream node of the last feature. For a list
                ' ordered from downstream to upstream, where each feature's upstream node is the
                ' next feature's downstream node, every node appears once.
                Dim data(ListOfUsek.Count + 1, 8) As Object
                data(0, 0) = UpdateLanguageOfTextItem("stationing_water_level_table_0")
                data(0, 1) = UpdateLanguageOfTextItem("stationing_water_level_table_1")
                data(0, 2) = UpdateLanguageOfTextItem("stationing_water_level_table_2")
                data(0, 3) = UpdateLanguageOfTextItem("stationing_water_level_table_3")
                data(0, 4) = UpdateLanguageOfTextItem("stationing_water_level_table_4")
                data(0, 5) = UpdateLanguageOfTextItem("stationing_water_level_table_5")
                data(0, 6) = UpdateLanguageOfTextItem("stationing_water_level_table_6")
                data(0, 7) = UpdateLanguageOfTextItem("stationing_water_level_table_7")
                Dim dblValue As Double
                Dim thisFeature As IFeature
                Dim i_max As Integer = ListOfUsek.Count - 1
                For i As Integer = 0 To i_max
                    thisFeature = sellaTiaObvebexAttributes.GetPipeDownstreamNode(ListOfUsek.Item(i))
                    If Not thisFeature Is Nothing Then
                        dblValue = sellaTiaObvebexAttributes.GetNodeStationing(thisFeature)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            ' Column 0 holds the stationing times 1000, rounded to two places, so
                            ' 1.2345 gives 1234.5. Columns 1, 2, 3 and 6 hold the ID, terrain,
                            ' invert and the node's maximum water level. Columns 4, 5 and 7 depend
                            ' on the feature's table, below.
                            data(1 + i, 0) = Math.Round(1000 * dblValue, 2)
                        End If
                        data(1 + i, 1) = thisFeature.sellaTiaID
                        dblValue = sellaTiaObvebexAttributes.GetNodeTerrainLevel(thisFeature)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(1 + i, 2) = Math.Round(dblValue, 2)
                        End If
                        dblValue = sellaTiaObvebexAttributes.GetNodeInvertLevel(thisFeature)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(1 + i, 3) = Math.Round(dblValue, 2)
                        End If
                        dblValue = sellaTiaObvebexAttributes.GetNodeMaxWaterLevel(thisFeature)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(1 + i, 6) = Math.Round(dblValue, 2)
                        End If
                    End If
                    ' For k_usek, columns 4, 5 and 7 hold the downstream level, the profile height
                    ' and the maximum downstream water level. k_cerpadlo fills only column 7, from
                    ' the downstream node. k_preliv and k_otvor put crest level and overflow
                    ' height into 4 and 5, and take column 7 from the upstream node. Other tables
                    ' leave these three columns empty.
                    If String.Equals(ListOfUsek.Item(i).Parent.Name, "k_usek") Then
                        dblValue = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(ListOfUsek.Item(i), False)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(1 + i, 4) = Math.Round(dblValue, 2)
                        End If
                        dblValue = sellaTiaObvebexAttributes.GetPipeProfileHeight(ListOfUsek.Item(i))
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(1 + i, 5) = Math.Round(dblValue, 2)
                        End If
                        dblValue = sellaTiaObvebexAttributes.GetPipeMaxDownstreamWaterLevel(ListOfUsek.Item(i))
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(1 + i, 7) = Math.Round(dblValue, 2)
                        End If
                    ElseIf String.Equals(ListOfUsek.Item(i).Parent.Name, "k_cerpadlo") Then
                        dblValue = sellaTiaObvebexAttributes.GetNodeMaxWaterLevel(thisFeature)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(1 + i, 7) = Math.Round(dblValue, 2)
                        End If
                    ElseIf String.Equals(ListOfUsek.Item(i).Parent.Name, "k_preliv") OrElse String.Equals(ListOfUsek.Item(i).Parent.Name, "k_otvor") Then
                        dblValue = sellaTiaObvebexAttributes.GetWeirCrestLevel(ListOfUsek.Item(i))
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(1 + i, 4) = Math.Round(dblValue, 2)
                        End If
                        dblValue = sellaTiaObvebexAttributes.GetWeirOverflowHeight(ListOfUsek.Item(i))
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(1 + i, 5) = Math.Round(dblValue, 2)
                        End If
                        ' thisFeature is replaced here by the upstream node. The next pass sets it
                        ' again from its own feature.
                        thisFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(ListOfUsek.Item(i))
                        dblValue = sellaTiaObvebexAttributes.GetNodeMaxWaterLevel(thisFeature)
                        If dblValue <> CDbl(Integer.MaxValue) Then
                            data(1 + i, 7) = Math.Round(dblValue, 2)
                        End If
                    End If
                Next 'i
                ' i_max is at least 0 here because the list was checked for items. This row takes
                ' the upstream node of the last feature and leaves columns 4, 5 and 7 empty.
                thisFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(ListOfUsek.Item(i_max))
                If Not thisFeature Is Nothing Then
                    dblValue = sellaTiaObvebexAttributes.GetNodeStationing(thisFeature)
                    If dblValue <> CDbl(Integer.MaxValue) Then
                        data(2 + i_max, 0) = Math.Round(1000 * dblValue, 2)
                    End If
                    data(2 + i_max, 1) = thisFeature.sellaTiaID
                    dblValue = sellaTiaObvebexAttributes.GetNodeTerrainLevel(thisFeature)
                    If dblValue <> CDbl(Integer.MaxValue) Then
                        data(2 + i_max, 2) = Math.Round(dblValue, 2)
                    End If
                    dblValue = sellaTiaObvebexAttributes.GetNodeInvertLevel(thisFeature)
                    If dblValue <> CDbl(Integer.MaxValue) Then
                        data(2 + i_max, 3) = Math.Round(dblValue, 2)
                    End If
                    dblValue = sellaTiaObvebexAttributes.GetNodeMaxWaterLevel(thisFeature)
                    If dblValue <> CDbl(Integer.MaxValue) Then
                        data(2 + i_max, 6) = Math.Round(dblValue, 2)
                    End If
                End If
                Dim Sheet1 As IWorksheet = dataGrid.ActiveWorksheet
                Sheet1.Name = UpdateLanguageOfTextItem("selection")
                Dim SheetRange1 As IRange = Sheet1.Cells(0, 0, data.GetLength(0) - 1, data.GetLength(1) - 1)
                SheetRange1.Value = data
                SheetRange1.Columns.AutoFit()
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:FillGridBySelectionList_StationingAndWaterLevel", ex)
        Finally
            dataGrid.ReleaseLock()
        End Try
    End Sub

    Public Sub FillGridByData_ListOfStrings(ByRef dataGrid As SpreadsheetGear.Windows.Forms.WorkbookView, _
                                                                ByVal data_list As List(Of String), _
                                                                ByVal data_name As String, _
                                                                ByVal data_separator_array As String())
        Try
            dataGrid.GetLock()
            If Not data_list Is Nothing AndAlso data_list.Count > 0 Then
                ' The first string fixes the column count. Later strings with more parts are cut
                ' off, while one with fewer parts throws IndexOutOfRangeException, which the Catch
                ' logs before anything reaches the sheet. StringSplitOptions.None keeps empty
                ' fields, so values stay in their columns.
                Dim sa() As String = data_list.Item(0).Split(data_separator_array, StringSplitOptions.None)
                Dim i_max As Integer = data_list.Count - 1
                Dim j_max As Integer = sa.Count - 1
                ' Upper bounds of i_max + 1 and j_max + 1 give one more row and one more column
                ' than the data. Example: three strings of two parts make a 4 × 3 array, written
                ' with an empty last row and column.
                Dim data(i_max + 1, j_max + 1) As Object
                For i As Integer = 0 To i_max
                    sa = data_list.Item(i).Split(data_separator_array, StringSplitOptions.None)
                    For j As Integer = 0 To j_max
                        data(i, j) = sa(j)
                    Next 'j
                Next 'i
                Dim Sheet1 As IWorksheet = dataGrid.ActiveWorksheet
                Sheet1.Name = data_name
                Dim SheetRange1 As IRange = Sheet1.Cells(0, 0, data.GetLength(0) - 1, data.GetLength(1) - 1)
                SheetRange1.Value = data
                SheetRange1.Columns.AutoFit()
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:FillGridByData_StringBuilder", ex)
        Finally
            dataGrid.ReleaseLock()
        End Try
    End Sub

#Region "CROSSING COMPUTATION"

    ''' <summary>
    ''' main function for computation of crossing points of selected feature with given crossing information
    ''' For this purpose is used table krizeni_soubeh
    ''' ListOfCrossingPoints for drawing is filled in this sub for further drawing on graphic display
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub RunCrossingComputation()
        Try
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_calculating_crossing_with_utilities"))
            sellaTiaService.StartProgress()
            ' Earlier results are cleared at the start, so each run replaces them. The
            ' sewer-with-sewer and sewer-with-water steps run before the krizeni_soubeh
            ' definitions are checked, so their points stay in the list even when the no-utilities
            ' warning is shown and no Redraw happens.
            If Not ListOfCrossingPoints Is Nothing Then
                ListOfCrossingPoints.Clear()
            End If

            'COMPUTE INTERSECTION POINT OF SEWERS x SEWERS
            CrossingComputation_Sewer_x_Sewer()

            'COMPUTE INTERSECTION POINT OF SEWERS x WATER PIPES
            CrossingComputation_Sewer_x_Water()

            ' GetCrossingSideRunDefinition returns Nothing both when there are no rows and on
            ' errors. Both cases, like an empty list, lead to the no-utilities warning.
            Dim arr_cross_soube_table As List(Of structCrossingSideRun) = GetCrossingSideRunDefinition()
            If arr_cross_soube_table IsNot Nothing AndAlso arr_cross_soube_table.Count > 0 Then
                Dim list_of_selected_features As List(Of IFeature) = Nothing
                Dim slSystemNames As List(Of String) = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
                Dim j_max As Integer = slSystemNames.Count - 1
                Dim i_max As Integer = 0
                Dim progress_value As Integer = 0
                Dim pocet_stok As Integer = 0
                For j As Integer = 0 To j_max
                    ' Every sewer line table is checked for enabled features. pocet_stok counts
                    ' the tables that have some, and the no-sewer warning appears only when none
                    ' does. Points from all definitions are appended in definition order.
                    list_of_selected_features = sellaTiaService.Table(slSystemNames.Item(j)).SelectFeatures("ENABLED=True")
                    If list_of_selected_features IsNot Nothing AndAlso list_of_selected_features.Count > 0 Then
                        pocet_stok += 1
                        'SELECTION OF FEATURE FROM KANAL TABLE IS DONE
                        'START OF CROSSING COMPUTATION FOR SELECTION WITH CROSSING DEFINITIONS IN TABLE krizeni_soubeh
                        i_max = arr_cross_soube_table.Count - 1
                        progress_value = 0
                        sellaTiaService.ProgressValue(progress_value)

                        'SUBTANCE OF CROSSING COMPUTATION FOR SELECTION WITH SINGLE CROSSING DEFINITION
                        For i As Integer = 0 To i_max
                            ' The progress bar restarts at 0 for each table and moves once per
                            ' definition; with four definitions it shows 0, 25, 50 and 75.
                            progress_value = CInt(100 * i / (i_max + 1))
                            sellaTiaService.ProgressValue(progress_value)

                            Dim ListOfCrossingPointsOfThisCrossingDefinition As List(Of structCrossingPoint) = GetCrossingPoints(list_of_selected_features, arr_cross_soube_table.Item(i))
                            If ListOfCrossingPointsOfThisCrossingDefinition IsNot Nothing AndAlso ListOfCrossingPointsOfThisCrossingDefinition.Count > 0 Then
                                If ListOfCrossingPoints Is Nothing Then ListOfCrossingPoints = New List(Of structCrossingPoint)
                                ListOfCrossingPoints.AddRange(ListOfCrossingPointsOfThisCrossingDefinition)
                            End If
                        Next 'i

                    End If
                Next 'j
                If pocet_stok > 0 Then
                    sellaTiaService.Redraw()
                Else
                    MessageBox.Show(UpdateLanguageOfTextItem("prompt_no_sewer_pipes_defined"), UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                MessageBox.Show(UpdateLanguageOfTextItem("prompt_no_utilities_defined"), UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:RunCrossingComputation", ex)
        Finally
            ' Finally closes the progress bar and clears the status line, also after a warning or
            ' an error.
            sellaTiaService.EndProgress()
            sellaTiaService.ClearStatus()
        End Try
    End Sub

    Private Sub CrossingComputation_Sewer_x_Sewer()
        Try
            Dim selected_sewer_lines_FirstSet As List(Of IFeature) = Nothing
            Dim selected_sewer_lines_SecondSet As List(Of IFeature) = Nothing
            Dim slSystemNames As List(Of String) = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
            Dim i_max As Integer = slSystemNames.Count - 1
            Dim j_max As Integer = slSystemNames.Count - 1
            For i As Integer = 0 To i_max
                selected_sewer_lines_FirstSet = sellaTiaService.Table(slSystemNames.Item(i)).SelectFeatures("ENABLED=True")
                If selected_sewer_lines_FirstSet IsNot Nothing AndAlso selected_sewer_lines_FirstSet.Count > 0 Then
                    ' j starts at 0, so each pair of tables is handled in both orders, and each
                    ' table is also paired with itself. Within one table, both orders of a crossing
                    ' pair are computed, so two crossing pipes give two points, one recorded
                    ' on each pipe.
                    For j As Integer = 0 To j_max
                        selected_sewer_lines_SecondSet = sellaTiaService.Table(slSystemNames.Item(j)).SelectFeatures("ENABLED=True")
                        If selected_sewer_lines_SecondSet IsNot Nothing AndAlso selected_sewer_lines_SecondSet.Count > 0 Then
                            ' A table paired with itself reaches GetCrossingPointsOfSewers as two
                            ' lists from separate SelectFeatures calls. A pair is skipped only
                            ' when both entries are the same object.
                            Dim ListOfCrossingPointsOfSewers As List(Of structCrossingPoint) = GetCrossingPointsOfSewers(selected_sewer_lines_FirstSet, selected_sewer_lines_SecondSet)
                            If ListOfCrossingPointsOfSewers IsNot Nothing AndAlso ListOfCrossingPointsOfSewers.Count > 0 Then
                                If ListOfCrossingPoints Is Nothing Then ListOfCrossingPoints = New List(Of structCrossingPoint)
                                ListOfCrossingPoints.AddRange(ListOfCrossingPointsOfSewers)
                            End If
                        End If
                    Next 'j
                End If
            Next 'i
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:CrossingComputation_Sewer_x_Sewer", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pairs every sewer line table with every "voda" line table, using only enabled features on
    ''' both sides, and appends the points found to ListOfCrossingPoints. GetCrossingPointsOfWater
    ''' logs its own errors; an error raised outside it stops the remaining pairs.
    ''' </summary>
    Private Sub CrossingComputation_Sewer_x_Water()
        Try
            Dim selected_sewer_lines As List(Of IFeature) = Nothing
            Dim selected_water_lines As List(Of IFeature) = Nothing
            Dim slSystemNamesKanal As List(Of String) = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
            Dim slSystemNamesVoda As List(Of String) = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda")

            Dim i_max As Integer = slSystemNamesKanal.Count - 1
            Dim j_max As Integer = slSystemNamesVoda.Count - 1
            For i As Integer = 0 To i_max
                selected_sewer_lines = sellaTiaService.Table(slSystemNamesKanal.Item(i)).SelectFeatures("ENABLED=True")
                If selected_sewer_lines IsNot Nothing AndAlso selected_sewer_lines.Count > 0 Then
                    For j As Integer = 0 To j_max
                        selected_water_lines = sellaTiaService.Table(slSystemNamesVoda.Item(j)).SelectFeatures("ENABLED=True")
                        If selected_water_lines IsNot Nothing AndAlso selected_water_lines.Count > 0 Then
                            Dim ListOfCrossingPointsOfWater As List(Of structCrossingPoint) = GetCrossingPointsOfWater(selected_sewer_lines, selected_water_lines)
                            If ListOfCrossingPointsOfWater IsNot Nothing AndAlso ListOfCrossingPointsOfWater.Count > 0 Then
                                If ListOfCrossingPoints Is Nothing Then ListOfCrossingPoints = New List(Of structCrossingPoint)
                                ListOfCrossingPoints.AddRange(ListOfCrossingPointsOfWater)
                            End If
                        End If
                    Next 'j
                End If
            Next 'i
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:CrossingComputation_Sewer_x_Water", ex)
        End Try
    End Sub

#Region "CROSSING SELECTIONS"

    ''' <summary>
    ''' Builds one definition per krizeni_soubeh row with a non-null vrstva, in row order. Numeric
    ''' columns holding DBNull stay 0. Returns Nothing when there are no such rows, and also on any
    ''' error, such as a missing column or a value CSng cannot convert, dropping the rows read so
    ''' far.
    ''' </summary>
    Private Function GetCrossingSideRunDefinition() As List(Of structCrossingSideRun)
        Try
            Dim list_of_rows As DataRow() = sellaTiaService.Table("krizeni_soubeh").DataTable.Select("not vrstva is null")
            If list_of_rows IsNot Nothing AndAlso list_of_rows.Length > 0 Then
                Dim ListOfResult As New List(Of structCrossingSideRun)
                Dim csr As New structCrossingSideRun
                For i As Integer = 0 To list_of_rows.Length - 1
                    ' The structure is a value type, so a fresh instance per row resets every
                    ' field. Reusing the old one would let a DBNull column keep the previous row's
                    ' value.
                    csr = New structCrossingSideRun
                    csr.vrstva = list_of_rows(i)("vrstva").ToString
                    csr.druh_siti = list_of_rows(i)("druh_siti").ToString
                    If list_of_rows(i)("krizeni").GetType IsNot GetType(System.DBNull) Then
                        csr.krizeni = CSng(list_of_rows(i)("krizeni"))
                    End If
                    If list_of_rows(i)("soubeh").GetType IsNot GetType(System.DBNull) Then
                        csr.soubeh = CSng(list_of_rows(i)("soubeh"))
                    End If
                    If list_of_rows(i)("hloubka").GetType IsNot GetType(System.DBNull) Then
                        csr.hloubka = CSng(list_of_rows(i)("hloubka"))
                    End If
                    If list_of_rows(i)("prumer").GetType IsNot GetType(System.DBNull) Then
                        csr.prumer = CSng(list_of_rows(i)("prumer"))
                    End If
                    ListOfResult.Add(csr)
                Next 'i
                Return ListOfResult
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetCrossingSideRunDefinition", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Intersects every system line with every feature of the definition's layer. Each point is
    ''' recorded on the system line and names the layer feature as its table and ID.
    ''' </summary>
    Private Function GetCrossingPoints(ByRef ListOfSystemLineFeatures As List(Of IFeature), _
                                       ByVal crossing_table As structCrossingSideRun) As List(Of structCrossingPoint)
        Try
            ' A definition whose vrstva names no loaded table yields Nothing. A table with data
            ' source type dstNone contributes all its features; any other table contributes only
            ' those with ENABLED=True.
            If sellaTiaService.Tables.ContainsKey(crossing_table.vrstva) Then
                Dim vrstva_features As List(Of IFeature) = Nothing
                If sellaTiaService.Table(crossing_table.vrstva).DataSourceType = enumDataSourceType.dstNone Then
                    vrstva_features = sellaTiaService.Table(crossing_table.vrstva).Features
                Else
                    vrstva_features = sellaTiaService.Table(crossing_table.vrstva).SelectFeatures("ENABLED=True")
                End If
                If Not vrstva_features Is Nothing AndAlso vrstva_features.Count > 0 Then
                    Dim ListOfXperimentalCrossingPoints As List(Of structCrossingPoint) = Nothing
                    ' cps is a structure reused for every point, and every one of its fields is
                    ' set again before each Add, so no value carries over from one point to the
                    ' next.
                    Dim cps As New structCrossingPoint
                    Dim i_max As Integer = ListOfSystemLineFeatures.Count - 1
                    Dim j_max As Integer = vrstva_features.Count - 1
                    Dim sv_list_vertexes_first_set As List(Of unEdPoint) = Nothing
                    Dim sv_list_vertexes_second_set As List(Of unEdPoint) = Nothing
                    Dim list_of_intersection_vertexes As List(Of unEdPoint) = Nothing
                    Dim list_of_distance_of_vertexes As List(Of Double) = Nothing
                    Dim bottom_level_spad_of_pipe As Double = 0.0
                    Dim bottom_level_invert_of_pipe As Double = 0.0
                    Dim length_of_pipe As Double = 0.0
                    '?? BUDE TREBA ODFILTROVAT ZDAISPADOVE USEKY, TJ USEKY V NICHZ JE HODNOTA DOWNSTREAM LEVEL A UPSTREAM LEVEL STEJNÁ
                    For i As Integer = 0 To i_max
                        sv_list_vertexes_first_set = ListOfSystemLineFeatures.Item(i).GraphicObject.Vertexes
                        For j As Integer = 0 To j_max
                            sv_list_vertexes_second_set = vrstva_features.Item(j).GraphicObject.Vertexes
                            'RUN INTERSECTION OF POLYLINES: VERTEXES OF LINES IS CHECKED AS VERTICI, POTENTIAL IS EXTENDED
                            sellaTiaObvebexMath.IntersectionOfTwoPolylines(sv_list_vertexes_first_set, sv_list_vertexes_second_set, list_of_intersection_vertexes, list_of_distance_of_vertexes, True, True)
                            If list_of_intersection_vertexes IsNot Nothing AndAlso list_of_intersection_vertexes.Count > 0 Then
                                If ListOfXperimentalCrossingPoints Is Nothing Then ListOfXperimentalCrossingPoints = New List(Of structCrossingPoint)
                                For k As Integer = 0 To list_of_intersection_vertexes.Count - 1
                                    cps.table = crossing_table.vrstva
                                    cps.sellatia_id = vrstva_features.Item(j).sellaTiaID
                                    cps.point = New unEdPoint(list_of_intersection_vertexes.Item(k).X, list_of_intersection_vertexes.Item(k).Y, list_of_intersection_vertexes.Item(k).Z)

                                    ' When both end nodes of the system line have terrain levels,
                                    ' a 3D line gives Z from its own vertexes. Otherwise terrain
                                    ' is interpolated along the line by the point's distance, and
                                    ' hloubka is subtracted. Example: terrain 250.0 and 248.0,
                                    ' length 100, distance 25 and hloubka 1.2 give 248.3. Only the
                                    ' interpolated case subtracts hloubka. With an unset terrain,
                                    ' Z stays as the intersection gave it.
                                    bottom_level_spad_of_pipe = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeUpstreamNode(ListOfSystemLineFeatures.Item(i)))
                                    If bottom_level_spad_of_pipe <> CDbl(Integer.MaxValue) Then
                                        bottom_level_invert_of_pipe = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeDownstreamNode(ListOfSystemLineFeatures.Item(i)))
                                        If bottom_level_invert_of_pipe <> CDbl(Integer.MaxValue) Then
                                            If sellaTiaObvebexMath.IsPolyline3D(sv_list_vertexes_first_set, bottom_level_spad_of_pipe, bottom_level_invert_of_pipe) Then
                                                'pokud je usek 3D potom se zaktualizuje hodnota úseky ve 3D prostoru
                                                'a vyska Z bodu prurezu se nastavuje podle kóty [Z] na usecce potrubi
                                                sellaTiaObvebexMath.UpdateIntersectionPointElevationOn3DPolyline(sv_list_vertexes_first_set, list_of_intersection_vertexes.Item(k))
                                                cps.point.Z = list_of_intersection_vertexes.Item(k).Z
                                            Else
                                                length_of_pipe = sellaTiaObvebexMath.LengthOfPolyline(sv_list_vertexes_first_set)
                                                If length_of_pipe <> CDbl(Integer.MaxValue) AndAlso length_of_pipe <> 0 Then
                                                    cps.point.Z = bottom_level_spad_of_pipe - list_of_distance_of_vertexes.Item(k) * ((bottom_level_spad_of_pipe - bottom_level_invert_of_pipe) / length_of_pipe)
                                                    'z průsečikové kóty se odečte hloubka
                                                    cps.point.Z -= crossing_table.hloubka
                                                End If
                                            End If
                                        End If
                                    End If

                                    cps.system_feature_table = ListOfSystemLineFeatures(i).Parent.Name
                                    cps.system_feature_sellatia_id = ListOfSystemLineFeatures(i).sellaTiaID
                                    cps.system_feature_distance = CSng(list_of_distance_of_vertexes.Item(k))

                                    cps.stoka = sellaTiaObvebexAttributes.GetPipeSewerName(ListOfSystemLineFeatures(i))
                                    cps.sirka = crossing_table.prumer
                                    cps.vyska = crossing_table.prumer
                                    cps.description = crossing_table.druh_siti
                                    ' A positive prumer adds 1000 times its value to the text, so
                                    ' prumer 0.25 turns "<druh_siti>" into "<druh_siti>, DN250".
                                    If crossing_table.prumer > 0 Then
                                        cps.description = String.Format("{0}, DN{1}", cps.description, 1000 * crossing_table.prumer)
                                    End If

                                    ' Points closer than 0.001 to a point already kept for this
                                    ' definition are dropped, whichever lines they came from.
                                    ' Points of other definitions and of the sewer steps are not
                                    ' compared.
                                    If Not IsCrossingPointInSuperposition(ListOfXperimentalCrossingPoints, cps) Then
                                        ListOfXperimentalCrossingPoints.Add(cps)
                                    End If

                                Next 'k
                            End If
                        Next 'j
                    Next 'i
                    ' Returns Nothing when no pair intersected. An error anywhere also returns
                    ' Nothing, discarding the points found so far.
                    Return ListOfXperimentalCrossingPoints
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetCrossingPoints", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' For each pair of different features, the first set supplies the sewer line the point is
    ''' recorded on. The second set supplies the crossed line, whose table, ID, elevation and
    ''' description go into the point. Unlike GetCrossingPoints, points that nearly coincide are not
    ''' filtered out.
    ''' </summary>
    Private Function GetCrossingPointsOfSewers(ByRef ListOfSewerLines_FirstSet As List(Of IFeature), ByRef ListOfSewerLines_SecondSet As List(Of IFeature)) As List(Of structCrossingPoint)
        Try
            Dim ListOfXperimentalCrossingPoints As List(Of structCrossingPoint) = Nothing
            Dim xp As New structCrossingPoint
            Dim i_max As Integer = ListOfSewerLines_FirstSet.Count - 1
            Dim j_max As Integer = ListOfSewerLines_SecondSet.Count - 1
            Dim net_type_index As Integer = 0
            Dim sv_list_vertexes_first_set As List(Of unEdPoint) = Nothing
            Dim sv_list_vertexes_second_set As List(Of unEdPoint) = Nothing
            Dim list_of_intersection_vertexes As List(Of unEdPoint) = Nothing
            Dim list_of_distance_of_vertexes As List(Of Double) = Nothing
            Dim bottom_level_spad_of_pipe As Double = 0.0
            Dim bottom_level_invert_of_pipe As Double = 0.0
            Dim length_of_pipe As Double = 0.0
            Dim length_of_pipe_to_dist As Double = 0.0
            Dim filtered_row As DataRow() = Nothing
            For i As Integer = 0 To i_max
                sv_list_vertexes_first_set = ListOfSewerLines_FirstSet.Item(i).GraphicObject.Vertexes
                For j As Integer = 0 To j_max
                    If ListOfSewerLines_FirstSet.Item(i) IsNot ListOfSewerLines_SecondSet.Item(j) Then
                        sv_list_vertexes_second_set = ListOfSewerLines_SecondSet.Item(j).GraphicObject.Vertexes
                        'RUN INTERSECTION OF POLYLINES: VERTEXES OF LINES IS CHECKED AS VERTICI, POTENTIAL IS EXTENDED
                        sellaTiaObvebexMath.IntersectionOfTwoPolylines(sv_list_vertexes_first_set, sv_list_vertexes_second_set, list_of_intersection_vertexes, list_of_distance_of_vertexes, False, True)
                        If list_of_intersection_vertexes IsNot Nothing AndAlso list_of_intersection_vertexes.Count > 0 Then
                            If ListOfXperimentalCrossingPoints Is Nothing Then ListOfXperimentalCrossingPoints = New List(Of structCrossingPoint)
                            For k As Integer = 0 To list_of_intersection_vertexes.Count - 1
                                xp.table = ListOfSewerLines_SecondSet.Item(j).Parent.Name
                                xp.sellatia_id = ListOfSewerLines_SecondSet.Item(j).sellaTiaID
                                xp.point = New unEdPoint(list_of_intersection_vertexes.Item(k).X, list_of_intersection_vertexes.Item(k).Y, list_of_intersection_vertexes.Item(k).Z)

                                ' Z comes from the crossed line's own upstream and downstream
                                ' levels, not from node terrain, and no depth is subtracted. If
                                ' either level is unset, Z stays as the intersection gave it.
                                bottom_level_spad_of_pipe = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(ListOfSewerLines_SecondSet.Item(j), False)
                                If bottom_level_spad_of_pipe <> CDbl(Integer.MaxValue) Then
                                    bottom_level_invert_of_pipe = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(ListOfSewerLines_SecondSet.Item(j), False)
                                    If bottom_level_invert_of_pipe <> CDbl(Integer.MaxValue) Then
                                        If sellaTiaObvebexMath.IsPolyline3D(sv_list_vertexes_second_set, bottom_level_spad_of_pipe, bottom_level_invert_of_pipe) Then
                                            'pokud je usek 3D potom se zaktualizuje hodnota úseky ve 3D prostoru
                                            'a vyska Z bodu sekani se nastavuje podle kóty [Z] na usecce potrubi
                                            sellaTiaObvebexMath.UpdateIntersectionPointElevationOn3DPolyline(sv_list_vertexes_second_set, list_of_intersection_vertexes.Item(k))
                                            xp.point.Z = list_of_intersection_vertexes.Item(k).Z
                                        Else
                                            'jinak se vyska bodu sekani dopocte podle kóty [UpstreamLevel] a [DownstreamLevel]
                                            length_of_pipe = sellaTiaObvebexMath.LengthOfPolyline(sv_list_vertexes_second_set)
                                            If length_of_pipe <> CDbl(Integer.MaxValue) AndAlso length_of_pipe <> 0 Then
                                                ' The distance is measured along the crossed pipe
                                                ' from its first vertex.
                                                ' Example: levels 100.0 and 99.0, length 50 and a
                                                ' point 20 away give 99.6.
                                                sellaTiaObvebexMath.PointToPolylineDistance(sv_list_vertexes_second_set, list_of_intersection_vertexes.Item(k), Nothing, length_of_pipe_to_dist, False)
                                                xp.point.Z = bottom_level_spad_of_pipe - length_of_pipe_to_dist * ((bottom_level_spad_of_pipe - bottom_level_invert_of_pipe) / length_of_pipe)
                                            End If
                                        End If
                                    End If
                                End If

                                xp.system_feature_table = ListOfSewerLines_FirstSet(i).Parent.Name
                                xp.system_feature_sellatia_id = ListOfSewerLines_FirstSet(i).sellaTiaID
                                xp.system_feature_distance = CSng(list_of_distance_of_vertexes.Item(k))
                                xp.stoka = sellaTiaObvebexAttributes.GetPipeSewerName(ListOfSewerLines_FirstSet(i))

                                '??? KVULI TABULCE SO MUSIM OSETRIT I TABULKU k_otvor
                                xp.description = sellaTiaService.GetLanguageCorrectTextOfItem("names.kanal")
                                ' The description starts from the translated "names.kanal". For a
                                ' k_usek line, its subtype name replaces that text when
                                ' c_k_usek_subtype has exactly one matching row. Then ", " and the
                                ' profile name are added, and then the c_system_odvodneni name for
                                ' its net type in parentheses, giving "<subtype>, <profile>
                                ' (<name>)".
                                If String.Equals(xp.table, "k_usek") Then
                                    ' bottom_level_spad_of_pipe and bottom_level_invert_of_pipe
                                    ' are reused here to hold the profile width and height, with
                                    ' unset values taken as 0, for sirka and vyska.
                                    bottom_level_spad_of_pipe = sellaTiaObvebexAttributes.GetPipeProfileWidth(ListOfSewerLines_SecondSet.Item(j))
                                    If bottom_level_spad_of_pipe = CDbl(Integer.MaxValue) Then bottom_level_spad_of_pipe = 0.0
                                    bottom_level_invert_of_pipe = sellaTiaObvebexAttributes.GetPipeProfileHeight(ListOfSewerLines_SecondSet.Item(j))
                                    If bottom_level_invert_of_pipe = CDbl(Integer.MaxValue) Then bottom_level_invert_of_pipe = 0.0
                                    xp.sirka = CSng(bottom_level_spad_of_pipe)
                                    xp.vyska = CSng(bottom_level_invert_of_pipe)
                                    If ListOfSewerLines_SecondSet(j).SubType > -1 Then
                                        filtered_row = sellaTiaService.Table("c_k_usek_subtype").DataTable.Select(String.Format("hodnota={0}", ListOfSewerLines_SecondSet(j).SubType))
                                        If Not filtered_row Is Nothing AndAlso filtered_row.Length = 1 Then
                                            xp.description = filtered_row(0)("nazev").ToString
                                        Else
                                            ' With no matching row or with several, the base text
                                            ' stays and the subtype value goes only to the debug
                                            ' output.
                                            System.Diagnostics.Debug.WriteLine("ListOfSewerLines_SecondSet : " & ListOfSewerLines_SecondSet(j).SubType.ToString)
                                        End If
                                    End If
                                    If ListOfSewerLines_SecondSet(j).Parent.DataTable.Columns.Contains("c_profil_nazev") Then
                                        Dim s As String = sellaTiaObvebexAttributes.GetPipeProfileName(ListOfSewerLines_SecondSet.Item(j))
                                        If s.Length > 0 Then
                                            xp.description = String.Format("{0}, {1}", xp.description, s)
                                        End If
                                    End If
                                    net_type_index = sellaTiaObvebexAttributes.GetPipeNetType(ListOfSewerLines_SecondSet.Item(j))
                                    If net_type_index > -1 AndAlso net_type_index <> Integer.MaxValue Then
                                        filtered_row = sellaTiaService.Table("c_system_odvodneni").DataTable.Select(String.Format("hodnota={0}", net_type_index))
                                        If filtered_row IsNot Nothing AndAlso filtered_row.Length > 0 Then
                                            xp.description = String.Format("{0} ({1})", xp.description, filtered_row(0)("nazev").ToString)
                                        End If
                                    End If
                                Else
                                    ' Other tables get sirka and vyska of 0, then an optional
                                    ' profile name, then " - " and the line's note. When the note
                                    ' is empty, the translated "names." plus the table name is
                                    ' used instead.
                                    xp.sirka = 0.0
                                    xp.vyska = 0.0
                                    If ListOfSewerLines_SecondSet(j).Parent.DataTable.Columns.Contains("c_profil_nazev") Then
                                        Dim s As String = sellaTiaObvebexAttributes.GetPipeProfileName(ListOfSewerLines_SecondSet.Item(j))
                                        If s.Length > 0 Then
                                            xp.description = String.Format("{0}, {1}", xp.description, s)
                                        End If
                                    End If
                                    Dim u As String = sellaTiaObvebexAttributes.GetPipeNote(ListOfSewerLines_SecondSet.Item(j))
                                    If u.Length < 1 Then
                                        u = sellaTiaService.GetLanguageCorrectTextOfItem(String.Concat("names.", ListOfSewerLines_SecondSet.Item(j).Parent.Name))
                                    End If
                                    xp.description = String.Concat(xp.description, " - ", u)
                                End If

                                ListOfXperimentalCrossingPoints.Add(xp)
                            Next 'k
                        End If
                    End If
                Next 'j
            Next 'i
            ' Returns Nothing when nothing intersected, and also on error, which discards the
            ' points found so far.
            Return ListOfXperimentalCrossingPoints
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetCrossingPointsOfSewers", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Pairs sewer lines, first, with water lines, second. The point is recorded on the sewer line,
    ''' while its table, ID, elevation and description come from the water line. There is no check
    ''' for a feature paired with itself.
    ''' </summary>
    Private Function GetCrossingPointsOfWater(ByRef ListOfSewerLines As List(Of IFeature), ByRef ListOfWaterLines As List(Of IFeature)) As List(Of structCrossingPoint)
        Try
            Dim ListOfXperimentalCrossingPoints As List(Of structCrossingPoint) = Nothing
            Dim xp As New structCrossingPoint
            Dim i_max As Integer = ListOfSewerLines.Count - 1
            Dim j_max As Integer = ListOfWaterLines.Count - 1
            Dim sv_list_vertexes_first_set As List(Of unEdPoint) = Nothing
            Dim sv_list_vertexes_second_set As List(Of unEdPoint) = Nothing
            Dim list_of_intersection_vertexes As List(Of unEdPoint) = Nothing
            Dim list_of_distance_of_vertexes As List(Of Double) = Nothing
            Dim bottom_level_spad_of_pipe As Double = 0.0
            Dim bottom_level_invert_of_pipe As Double = 0.0
            Dim length_of_pipe As Double = 0.0
            Dim length_of_pipe_to_dist As Double = 0.0
            Dim filtered_row As DataRow() = Nothing
            For i As Integer = 0 To i_max
                sv_list_vertexes_first_set = ListOfSewerLines.Item(i).GraphicObject.Vertexes
                For j As Integer = 0 To j_max
                    sv_list_vertexes_second_set = ListOfWaterLines.Item(j).GraphicObject.Vertexes
                    'RUN INTERSECTION OF POLYLINES: VERTEXES OF LINES IS CHECKED AS VERTICI, POTENTIAL IS EXTENDED
                    sellaTiaObvebexMath.IntersectionOfTwoPolylines(sv_list_vertexes_first_set, sv_list_vertexes_second_set, list_of_intersection_vertexes, list_of_distance_of_vertexes, False, True)
                    If list_of_intersection_vertexes IsNot Nothing AndAlso list_of_intersection_vertexes.Count > 0 Then
                        If ListOfXperimentalCrossingPoints Is Nothing Then ListOfXperimentalCrossingPoints = New List(Of structCrossingPoint)
                        For k As Integer = 0 To list_of_intersection_vertexes.Count - 1
                            xp.table = ListOfWaterLines.Item(j).Parent.Name
                            xp.sellatia_id = ListOfWaterLines.Item(j).sellaTiaID
                            xp.point = New unEdPoint(list_of_intersection_vertexes.Item(k).X, list_of_intersection_vertexes.Item(k).Y, list_of_intersection_vertexes.Item(k).Z)

                            ' Z is interpolated between the invert levels of the water line's end
                            ' nodes, by the point's distance along the water line from its first
                            ' vertex, or taken from a 3D line. No depth is subtracted, and an
                            ' unset level leaves Z as the intersection gave it.
                            bottom_level_spad_of_pipe = sellaTiaObvebexAttributes.GetNodeInvertLevel(sellaTiaObvebexAttributes.GetPipeUpstreamNode(ListOfWaterLines.Item(j)))
                            If bottom_level_spad_of_pipe <> CDbl(Integer.MaxValue) Then
                                bottom_level_invert_of_pipe = sellaTiaObvebexAttributes.GetNodeInvertLevel(sellaTiaObvebexAttributes.GetPipeDownstreamNode(ListOfWaterLines.Item(j)))
                                If bottom_level_invert_of_pipe <> CDbl(Integer.MaxValue) Then
                                    If sellaTiaObvebexMath.IsPolyline3D(sv_list_vertexes_second_set, bottom_level_spad_of_pipe, bottom_level_invert_of_pipe) Then
                                        'pokud je usek 3D potom se zaktualizuje hodnota úseky ve 3D prostoru
                                        'a vyska Z bodu sekani se nastavuje podle kóty [Z] na usecce potrubi
                                        sellaTiaObvebexMath.UpdateIntersectionPointElevationOn3DPolyline(sv_list_vertexes_second_set, list_of_intersection_vertexes.Item(k))
                                        xp.point.Z = list_of_intersection_vertexes.Item(k).Z
                                    Else
                                        'jinak se vyska bodu sekani dopocte podle kóty [UpstreamLevel] a [DownstreamLevel]
                                        length_of_pipe = sellaTiaObvebexMath.LengthOfPolyline(sv_list_vertexes_second_set)
                                        If length_of_pipe <> CDbl(Integer.MaxValue) AndAlso length_of_pipe <> 0 Then
                                            sellaTiaObvebexMath.PointToPolylineDistance(sv_list_vertexes_second_set, list_of_intersection_vertexes.Item(k), Nothing, length_of_pipe_to_dist, False)
                                            xp.point.Z = bottom_level_spad_of_pipe - length_of_pipe_to_dist * ((bottom_level_spad_of_pipe - bottom_level_invert_of_pipe) / length_of_pipe)
                                        End If
                                    End If
                                End If
                            End If

                            xp.system_feature_table = ListOfSewerLines(i).Parent.Name
                            xp.system_feature_sellatia_id = ListOfSewerLines(i).sellaTiaID
                            xp.system_feature_distance = CSng(list_of_distance_of_vertexes.Item(k))
                            xp.stoka = sellaTiaObvebexAttributes.GetPipeSewerName(ListOfSewerLines(i))

                            '?? BUDE VHODNE PRELEDAT DO STR. TABULKY UPRESNENI O PUVODU POTRUBI (VODOVOD, æOV NAPR.)
                            xp.description = sellaTiaService.GetLanguageCorrectTextOfItem("names.voda")
                            ' A v_potrubi line takes both sirka and vyska from its prumer column,
                            ' with DBNull as 0. Its subtype name comes from c_v_potrubi_subtype
                            ' when exactly one row matches. A missing prumer column throws, and
                            ' the Catch then discards the whole result for this pair of tables.
                            If String.Equals(xp.table, "v_potrubi") Then
                                If ListOfWaterLines(j).DataRow("prumer").GetType IsNot GetType(System.DBNull) Then
                                    bottom_level_spad_of_pipe = CDbl(ListOfWaterLines(j).DataRow("prumer"))
                                Else
                                    bottom_level_spad_of_pipe = 0.0
                                End If
                                xp.sirka = CSng(bottom_level_spad_of_pipe)
                                xp.vyska = CSng(bottom_level_spad_of_pipe)
                                If ListOfWaterLines(j).SubType > -1 Then
                                    filtered_row = sellaTiaService.Table("c_v_potrubi_subtype").DataTable.Select(String.Format("hodnota={0}", ListOfWaterLines(j).SubType))
                                    If Not filtered_row Is Nothing AndAlso filtered_row.Length = 1 Then
                                        xp.description = filtered_row(0)("nazev").ToString
                                    End If
                                End If
                                If ListOfWaterLines(j).Parent.DataTable.Columns.Contains("c_profil_nazev") Then
                                    Dim s As String = sellaTiaObvebexAttributes.GetPipeProfileName(ListOfWaterLines(j))
                                    If s.Length > 0 Then
                                        xp.description = String.Format("{0}, {1}", xp.description, s)
                                    End If
                                End If
                            Else
                                ' Other water tables follow the same note-or-table-name rule as
                                ' sewer lines outside k_usek.
                                xp.sirka = 0.0
                                xp.vyska = 0.0
                                If ListOfWaterLines(j).Parent.DataTable.Columns.Contains("c_profil_nazev") Then
                                    Dim s As String = sellaTiaObvebexAttributes.GetPipeProfileName(ListOfWaterLines(j))
                                    If s.Length > 0 Then
                                        xp.description = String.Format("{0}, {1}", xp.description, s)
                                    End If
                                End If
                                Dim u As String = sellaTiaObvebexAttributes.GetPipeNote(ListOfWaterLines(j))
                                If u.Length < 1 Then
                                    u = sellaTiaService.GetLanguageCorrectTextOfItem(String.Concat("names.", ListOfWaterLines(j).Parent.Name))
                                End If
                                xp.description = String.Concat(xp.description, " - ", u)
                            End If

                            ListOfXperimentalCrossingPoints.Add(xp)
                        Next 'k
                    End If
                Next 'j
            Next 'i
            Return ListOfXperimentalCrossingPoints
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetCrossingPointsOfWater", ex)
        End Try
        Return Nothing
    End Function

#End Region 'CROSSING SELECTIONS

    ''' <summary>
    ''' Returns the positions in ListOfCrossingPoints whose sewer table and ID match the given line,
    ''' in list order. Returns Nothing when none match or when no points exist, so it never returns
    ''' an empty list. The positions stay valid only until the next RunCrossingComputation clears
    ''' the list.
    ''' </summary>
    Friend Function GetIndexesOfCrossingPointsOnLine(ByVal system_line_feature As IFeature) As List(Of Integer)
        Try
            If Not ListOfCrossingPoints Is Nothing AndAlso ListOfCrossingPoints.Count > 0 Then
                Dim ListOfIndexes As List(Of Integer) = Nothing
                For i As Integer = 0 To ListOfCrossingPoints.Count - 1
                    If String.Equals(ListOfCrossingPoints.Item(i).system_feature_table, system_line_feature.Parent.Name) AndAlso _
                        String.Equals(ListOfCrossingPoints.Item(i).system_feature_sellatia_id, system_line_feature.sellaTiaID) Then
                        If ListOfIndexes Is Nothing Then ListOfIndexes = New List(Of Integer)
                        ListOfIndexes.Add(i)
                    End If
                Next 'i
                Return ListOfIndexes
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetIndexesOfCrossingPointsOnLine", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Kontrola, ze bod kolize neni v prekryvu, kdy by se kreslil vice kolizi v jednom míste
    ''' </summary>
    ''' <param name="list_of_crossing_points"></param>
    ''' <param name="cs_pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsCrossingPointInSuperposition(ByRef list_of_crossing_points As List(Of structCrossingPoint), _
                                                    ByVal cs_pt As structCrossingPoint) As Boolean
        ' Linear scan, so checking each new point costs time in proportion to the number of points
        ' already kept.
        If Not list_of_crossing_points Is Nothing AndAlso list_of_crossing_points.Count > 0 Then
            Dim delta As Double = 0.001
            For i As Integer = 0 To list_of_crossing_points.Count - 1
                If sellaTiaObvebexMath.PointToPointDistance(list_of_crossing_points.Item(i).point, cs_pt.point, False) < delta Then
                    Return True
                End If
            Next 'i
        End If
        Return False
    End Function

#End Region 'CROSSING COMPUTATION

    ''' <summary>
    ''' Funkce vrací vlastní obsah jazykového balíčku - řetězec, který je uložen
    ''' pod klíčem text_item
    ''' </summary>
    ''' <param name="text_item">Klíče textu je struktura složená z cesty ke skříni, 
    ''' složce ve skříni a jména řetězce s pomlčkami místo mezer</param>
    ''' <returns>Vlastní vrací text daného řetězce</returns>
    ''' <remarks></remarks>
    Friend Function UpdateLanguageOfTextItem(ByVal text_item As String) As String
        ' Every key is prefixed with the namespace. Example: "save_title" becomes
        ' "sellaTia.Brararex.Kanal.save_title".
        Return sellaTiaService.GetLanguageCorrectTextOfItem(String.Format("sellaTia.Brararex.Kanal.{0}", text_item))
    End Function

    ''' <summary>
    ''' Sets the form caption from "&lt;form Name&gt;.Text" and walks the form's direct controls
    ''' through UpdateControl, which descends into containers. The form's Name must be set before
    ''' the call, because every key is built from it.
    ''' </summary>
    Friend Sub UpdateLanguageOfForm(ByRef frmForm As Form)
        frmForm.Text = UpdateLanguageOfTextItem(String.Format("{0}.Text", frmForm.Name))
        For Each objControl As Control In frmForm.Controls
            UpdateControl(frmForm.Name, objControl)
        Next 'objControl
    End Sub

    ''' <summary>
    ''' Branches on the exact runtime type. A control derived from Button, Panel or ToolStrip,
    ''' including MenuStrip and StatusStrip, matches no branch and is left untranslated together
    ''' with its children. Controls of other types, such as text boxes, are skipped.
    ''' </summary>
    Friend Sub UpdateControl(ByVal form_name As String, ByRef c As Control)
        If c.GetType Is GetType(Button) _
            OrElse c.GetType Is GetType(Label) _
            OrElse c.GetType Is GetType(CheckBox) _
            OrElse c.GetType Is GetType(RadioButton) Then
            ' Keys use the form name and the control name only, not the names of containers,
            ' so control names must be unique within the form. Example: button btnOk on form
            ' frmX reads "sellaTia.Brararex.Kanal.frmX.btnOk.Text".
            c.Text = UpdateLanguageOfTextItem(String.Format("{0}.{1}.Text", form_name, c.Name))
        ElseIf c.GetType Is GetType(GroupBox) _
            OrElse c.GetType Is GetType(TabPage) Then
            c.Text = UpdateLanguageOfTextItem(String.Format("{0}.{1}.Text", form_name, c.Name))
            For Each tsi As Control In c.Controls
                UpdateControl(form_name, tsi)
            Next 'tsi
        ElseIf c.GetType Is GetType(Panel) _
            OrElse c.GetType Is GetType(SplitContainer) _
            OrElse c.GetType Is GetType(SplitterPanel) _
            OrElse c.GetType Is GetType(TableLayoutPanel) Then
            For Each tsi As Control In c.Controls
                UpdateControl(form_name, tsi)
            Next 'tsi
        ElseIf c.GetType Is GetType(DataGridView) Then
            'v části uživatelská nastavení je datagrid, kde se přidávají položky datagridu za běhu.
            'pokuƒ je nastaven Tag na hodnotu DONOTTRANSLATE u jména objektu, pak se neprovádí překlad názvu.
            'odkaz na zdroj řešení: http://msdn.microsoft.com/en-us/library/a952599f.aspx
            If Not CType(c, DataGridView).Tag Is Nothing AndAlso CType(c, DataGridView).Tag.ToString.Equals("DONOTTRANSLATE") Then
                'tato volba je použita pouze v uživatelských datových tabulkách
            Else
                ' Only DataGridViewTextBoxColumn headers are translated, with keys "<form>.<column
                ' Name>.HeaderText"; other column types keep their headers. The controls handled
                ' in these branches get whatever text the lookup returns.
                For Each dgvc As DataGridViewColumn In CType(c, DataGridView).Columns
                    If dgvc.GetType Is GetType(DataGridViewTextBoxColumn) Then
                        CType(dgvc, DataGridViewTextBoxColumn).HeaderText = UpdateLanguageOfTextItem(String.Format("{0}.{1}.HeaderText", form_name, dgvc.Name))
                    End If
                Next 'dgvc
            End If
        ElseIf c.GetType Is GetType(TabControl) Then
            ' Each TabPage goes through the GroupBox and TabPage branch, which sets its text and
            ' descends into its controls.
            For Each ctlPage As TabPage In CType(c, TabControl).TabPages
                UpdateControl(form_name, ctlPage)
            Next 'ctlPage
        ElseIf c.GetType Is GetType(ToolStrip) Then
            ' Items are dispatched by exact type; separators and any other item types are left as
            ' they are.
            For i_tsi As Integer = 0 To CType(c, ToolStrip).Items.Count - 1
                If CType(c, ToolStrip).Items(i_tsi).GetType Is GetType(ToolStripButton) Then
                    UpdateButtonItem(form_name, CType(CType(c, ToolStrip).Items(i_tsi), ToolStripButton))
                ElseIf CType(c, ToolStrip).Items(i_tsi).GetType Is GetType(ToolStripLabel) Then
                    UpdateLabelItem(form_name, CType(CType(c, ToolStrip).Items(i_tsi), ToolStripLabel))
                ElseIf CType(c, ToolStrip).Items(i_tsi).GetType Is GetType(ToolStripDropDownButton) Then
                    UpdateDropDownButtonItem(form_name, CType(CType(c, ToolStrip).Items(i_tsi), ToolStripDropDownButton))
                ElseIf CType(c, ToolStrip).Items(i_tsi).GetType Is GetType(ToolStripSplitButton) Then
                    UpdateSplitButtonItem(form_name, CType(CType(c, ToolStrip).Items(i_tsi), ToolStripSplitButton))
                End If
            Next 'i_tsi
        End If
    End Sub

    ''' <summary>
    ''' Text and ToolTipText are looked up separately. Each is assigned only when the result differs
    ''' from the query string without the plug-in prefix; otherwise the item keeps its designer
    ''' text.
    ''' </summary>
    Friend Sub UpdateButtonItem(ByVal form_name As String, ByRef tsb As ToolStripButton)
        Dim query As String = String.Format("{0}.{1}.Text", form_name, tsb.Name)
        Dim text As String = UpdateLanguageOfTextItem(query)
        If Not String.Equals(text, query) Then
            tsb.Text = text
        End If
        query = String.Format("{0}.{1}.ToolTipText", form_name, tsb.Name)
        text = UpdateLanguageOfTextItem(query)
        If Not String.Equals(text, query) Then
            tsb.ToolTipText = text
        End If
    End Sub

    ''' <summary>
    ''' Same rule as UpdateButtonItem, for labels on a tool strip.
    ''' </summary>
    Friend Sub UpdateLabelItem(ByVal form_name As String, ByRef tsb As ToolStripLabel)
        Dim query As String = String.Format("{0}.{1}.Text", form_name, tsb.Name)
        Dim text As String = UpdateLanguageOfTextItem(query)
        If Not String.Equals(text, query) Then
            tsb.Text = text
        End If
        query = String.Format("{0}.{1}.ToolTipText", form_name, tsb.Name)
        text = UpdateLanguageOfTextItem(query)
        If Not String.Equals(text, query) Then
            tsb.ToolTipText = text
        End If
    End Sub

    Friend Sub UpdateDropDownButtonItem(ByVal form_name As String, ByRef tsddb As ToolStripDropDownButton)
        Dim query As String = String.Format("{0}.{1}.Text", form_name, tsddb.Name)
        Dim text As String = UpdateLanguageOfTextItem(query)
        If Not String.Equals(text, query) Then
            tsddb.Text = text
        End If
        query = String.Format("{0}.{1}.ToolTipText", form_name, tsddb.Name)
        text = UpdateLanguageOfTextItem(query)
        If Not String.Equals(text, query) Then
            tsddb.ToolTipText = text
        End If

        'POGER POMOCI
        If Not tsddb.DropDownItems Is Nothing AndAlso tsddb.DropDownItems.Count > 0 Then
            ' After the button's own texts, each ToolStripMenuItem in its drop-down goes to
            ' UpdateMenuItem, which recurses into sub-menus. Other drop-down item types are
            ' skipped.
            For i_item As Integer = 0 To tsddb.DropDownItems.Count - 1
                If tsddb.DropDownItems(i_item).GetType Is GetType(ToolStripMenuItem) Then
                    UpdateMenuItem(form_name, CType(tsddb.DropDownItems(i_item), ToolStripMenuItem))
                End If
            Next 'i_item
        End If
    End Sub

    ''' <summary>
    ''' Same steps as UpdateDropDownButtonItem, for a split button.
    ''' </summary>
    Friend Sub UpdateSplitButtonItem(ByVal form_name As String, ByRef tssb As ToolStripSplitButton)
        Dim query As String = String.Format("{0}.{1}.Text", form_name, tssb.Name)
        Dim text As String = UpdateLanguageOfTextItem(query)
        If Not String.Equals(text, query) Then
            tssb.Text = text
        End If
        query = String.Format("{0}.{1}.ToolTipText", form_name, tssb.Name)
        text = UpdateLanguageOfTextItem(query)
        If Not String.Equals(text, query) Then
            tssb.ToolTipText = text
        End If

        'POGER POMOCI
        If Not tssb.DropDownItems Is Nothing AndAlso tssb.DropDownItems.Count > 0 Then
            For i_item As Integer = 0 To tssb.DropDownItems.Count - 1
                If tssb.DropDownItems(i_item).GetType Is GetType(ToolStripMenuItem) Then
                    UpdateMenuItem(form_name, CType(tssb.DropDownItems(i_item), ToolStripMenuItem))
                End If
            Next 'i_item
        End If
    End Sub

    Friend Sub UpdateMenuItem(ByVal form_name As String, ByRef tsi As ToolStripMenuItem)
        ' An item tagged DONOTTRANSLATE, or one standing in the MDI window list, keeps its text,
        ' but its sub-items are still processed. A replaced text also clears the item's tooltip.
        If tsi.Tag Is Nothing OrElse tsi.Tag.ToString <> "DONOTTRANSLATE" Then
            If Not tsi.IsMdiWindowListEntry Then
                Dim query As String = String.Format("{0}.{1}.Text", form_name, tsi.Name)
                Dim text As String = UpdateLanguageOfTextItem(query)
                If Not String.Equals(text, query) Then
                    tsi.Text = text
                    tsi.ToolTipText = String.Empty
                End If
            End If
        End If

        'POGER POMOCI
        If tsi.HasDropDownItems Then
            For i_item As Integer = 0 To tsi.DropDownItems.Count - 1
                If tsi.DropDownItems(i_item).GetType Is GetType(ToolStripMenuItem) Then
                    UpdateMenuItem(form_name, CType(tsi.DropDownItems(i_item), ToolStripMenuItem))
                End If
            Next 'i_item
        End If
    End Sub

#End Region 'FUNCTIONS and PROCEDURES

#Region "STRUCTURES"

    ''' <summary>
    ''' One row of krizeni_soubeh as read by GetCrossingSideRunDefinition. vrstva names the layer
    ''' table to intersect, druh_siti is the base description, prumer gives sirka, vyska and the DN
    ''' text, and hloubka is subtracted from interpolated elevations. Unset numeric columns stay 0.
    ''' </summary>
    Private Structure structCrossingSideRun
        Dim druh_siti As String
        Dim krizeni As Single
        Dim soubeh As Single
        Dim hloubka As Single
        Dim prumer As Single
        Dim vrstva As String
    End Structure

    ''' <summary>
    ''' table and sellatia_id name the crossed feature. The system_feature fields name the sewer
    ''' pipe the point belongs to, with system_feature_distance as returned by
    ''' IntersectionOfTwoPolylines.
    ''' </summary>
    Friend Structure structCrossingPoint
        Dim table As String
        Dim sellatia_id As String
        Dim point As unEdPoint
        Dim system_feature_table As String
        Dim system_feature_sellatia_id As String
        Dim system_feature_distance As Single
        Dim stoka As String
        ''' <summary>
        ''' sirka and vyska hold prumer for definition crossings, the profile width and height for
        ''' k_usek lines, prumer for v_potrubi lines, and 0 otherwise.
        ''' </summary>
        Dim sirka As Single
        Dim vyska As Single
        Dim description As String
    End Structure

#End Region 'STRUCTURES

End Module 'sellaTiaObvebexMain
