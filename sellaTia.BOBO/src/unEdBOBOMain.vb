' Keeps the shared state and helper routines of the BOBO code: limit and EPANET settings that
' LoadApplicationSettings and SaveApplicationSettings round-trip through unEdBOBO.xml, containers
' for result and measured time series, and the unEdService instance through which the helpers
' reach feature tables, translated texts, the last-used folder and error reporting.
' CreateInstanceOfUnEdService has to run before anything else, because the dialogs, settings I/O,
' topology queries, localization and GlobalWriteError itself all dereference unEdService. Most
' feature getters read a DataRow column and turn DBNull, a missing column or a failure into the
' NULL_VALUE sentinel, and setters take NULL_VALUE as a request to store DBNull. The remaining
' routines find connected features through node-ID filters, intersect polylines with a segment,
' open a docked sheet form and translate form controls with lookup keys built from form and
' control names.
Imports sellaTia.TypeLib

''' <summary>
''' Members here live at module level and are Friend or Public, so each field below exists once and
''' is shared by all code in the assembly; a value assigned from one form is seen by every other
''' caller.
''' </summary>
Module unEdBOBOMain
    'main instance of unEdServis
    Friend unEdService As unEdServis

    ''' <summary>
    ''' Starts as the user's Personal folder, then both dialog helpers overwrite it: first with the
    ''' service's ActiveDirectory (or Personal again when that is empty) before showing, then with
    ''' the chosen file's folder after OK.
    ''' </summary>
    Friend strApplicationPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

    'outflow limits
    Friend WaterLevelLimit As Integer = 10
    ''' <summary>
    ''' The limits and gaps below are only defaults: LoadApplicationSettings overwrites each one
    ''' whose element appears in unEdBOBO.xml with a non-empty value attribute, and
    ''' SaveApplicationSettings writes the current values back. Math.Round(1.07, 2) is still 1.07,
    ''' held here as a Single.
    ''' </summary>
    Friend DischargeLimit As Single = Math.Round(1.07, 2)
    Friend VelocityLimit As Single = 5.0
    Friend TimeLimit As Integer = 5
    'time gap from gradual inflow start to max. inflow value [hours]
    Friend TimeGap As Integer = 24
    'time gap from gradual inflow end to original flow value [minutes]
    Friend LTSGap As Integer = 15
    'time steps shift for dilution rate curve
    Friend WeirDilutionRateTimeStepShift As Single = 0.0
    ''' <summary>
    ''' Stored in the settings file under the element name boolBothSides; like
    ''' ReleaseComObjectsFromMemory it is read with CBool, so the file may hold True or False in any
    ''' letter case.
    ''' </summary>
    Friend boolBothSides As Boolean = False
    'settings for releasing COM objects from memory
    Friend ReleaseComObjectsFromMemory As Boolean = False

    'EPANET_RCRadius [m]
    Friend EPANET_RCRadius As Single = 300.0
    'EPANET_RCPressureReserve [m]
    Friend EPANET_RCPressure As Single = 15.0
    'building height column
    Friend EPANET_RCBuildingHeightColumn As String = "tlak_vyska"
    ''' <summary>
    ''' Being a value type, a structMPS starts with id 0 and its three lists set to Nothing, so
    ''' Initialize must run before anything is added to MPS_Q, MPS_H or MPS_V. Reading an item from
    ''' ListOfMPS gives a copy: changes to its scalar fields only last if the copy is written back
    ''' through the indexer, while the lists are shared references, so Adds made through a copy do
    ''' reach the stored item.
    ''' </summary>
    Friend Structure structMPS
        'mps table record id
        Public id As Integer
        'name of conduit
        Public pipe_name As String
        'name of drainage area
        Public region_name As String
        'conduit profile height
        Public profile_height As Double
        'conduit profile length
        Public pipe_length As Double
        'first and last of disc Q values for MPS
        Public MPS_Q As List(Of Integer)
        'first and last of disc H values for MPS
        Public MPS_H As List(Of Integer)
        'first and last of disc V values for MPS
        Public MPS_V As List(Of Integer)
        ''' <summary>
        ''' Puts every field into a known state and gives the record its own new empty lists;
        ''' pipe_length becomes 0.001 rather than 0, while profile_height becomes 0. Calling it
        ''' again on a filled record drops the previous lists.
        ''' </summary>
        Public Sub Initialize()
            Me.id = 0
            Me.pipe_name = Nothing
            Me.region_name = Nothing
            Me.profile_height = 0.0
            Me.pipe_length = 0.001
            Me.MPS_Q = New List(Of Integer)
            Me.MPS_H = New List(Of Integer)
            Me.MPS_V = New List(Of Integer)
        End Sub
    End Structure

    ''' <summary>
    ''' Equals Integer.MaxValue and is the "no value" sentinel throughout: most getters return it
    ''' when a column is missing, DBNull or unreadable, and setters treat it, their default
    ''' argument, as a request to store DBNull. A real stored value of exactly 2147483647 cannot be
    ''' told apart from no value. Double parameters are compared with it exactly, which works
    ''' because 2147483647 is represented exactly in a Double.
    ''' </summary>
    Friend Const NULL_VALUE As Integer = 2147483647
    Friend Const MIN_DISCHARGE_VALUE As Single = 0.0001

    'list of events
    Friend ListOfEvents As List(Of structEvents) = Nothing

    'list of event or actual summer day
    Friend ListOfMPS As List(Of structMPS) = Nothing
    Friend CurrentBaseIndex As Integer = 0

    'reach/dock/weir/pump code and its ts'd type (M=MOUSE, E=EPANET)
    Friend Structure structTSLocation
        ''' <summary>
        ''' Serves as the key of TSDataResult. A structure's default equality compares its fields,
        ''' so two locations built separately with the same StructType and the same StructName text
        ''' find the same dictionary entry.
        ''' </summary>
        Public StructType As enumStructType
        Public StructName As String
        Public Sub New(ByVal Type As enumStructType, ByVal Name As String)
            StructType = Type
            StructName = Name
        End Sub
    End Structure

    ''' <summary>
    ''' The constructor creates both lists empty, so an instance can be filled with Add straight
    ''' away; TSType holds enumTSType tags and TSData holds one List(Of Single) of values for each
    ''' added series.
    ''' </summary>
    Friend Class clsResultTSData
        'time series conti headers
        Public TSType As List(Of enumTSType) = Nothing
        Public TSData As List(Of List(Of Single)) = Nothing
        Public Sub New()
            TSType = New List(Of enumTSType)
            TSData = New List(Of List(Of Single))
        End Sub
    End Class
    'set of time series as result
    Friend TSDataResult As Dictionary(Of structTSLocation, clsResultTSData) = Nothing

    'set of time series readed ts from input file
    Friend TSDataMeasured As Dictionary(Of String, List(Of List(Of Double))) = Nothing

    'library of headers for TS compare
    Friend Structure structHeader
        ''' <summary>
        ''' All fields stay Nothing until FillHeader runs; TSCompareHeader below is declared without
        ''' calling it, so code reading its captions depends on FillHeader having been called on
        ''' that same variable first.
        ''' </summary>
        Public engine As String
        Public measured_TS As String
        Public compared_TS As String
        Public sum As String
        Public max As String
        Public max_time As String
        Public deviation As String
        ''' <summary>
        ''' Takes no arguments, so every call produces the same fixed English captions, with engine
        ''' always set to "MOUSE".
        ''' </summary>
        Public Sub FillHeader()
            engine = "MOUSE"
            measured_TS = "monitoring"
            compared_TS = "simulation"
            sum = "Volume [m3]"
            max = "Max. flow [m3/s]"
            max_time = "Occurrence time [hh:mm]"
            deviation = "deviation [%]"
        End Sub
    End Structure
    ''' <summary>
    ''' A structure is copied on assignment, so FillHeader has to be called on TSCompareHeader
    ''' itself, not on a local copy of it, for the captions to stay in the module field.
    ''' </summary>
    Friend TSCompareHeader As structHeader

    'structure for time series difinition to compare list
    Friend Structure structCompareDefinitionItem
        ''' <summary>
        ''' The constructor fixes the series type and position, leaves the name and the basic file
        ''' name empty, and opens a one-hour event window that starts at the moment of construction:
        ''' built at 10:15, the window ends at 11:15 of the same day.
        ''' </summary>
        Public compared_TS_name As String
        Public compared_TS_enum_type As enumTSType
        Public compared_TS_position As Integer
        Public basic_TS_file_name As String
        Public event_start As DateTime
        Public event_end As DateTime
        Public Sub New(ByVal enum_type As enumTSType, ByVal position As Integer)
            compared_TS_name = String.Empty
            compared_TS_enum_type = enum_type
            compared_TS_position = position
            basic_TS_file_name = String.Empty
            ' DateTime.Now gives local time and AddHours keeps the DateTime kind, so both bounds
            ' of the default window are local times.
            event_start = DateTime.Now
            event_end = event_start.AddHours(1.0)
        End Sub
    End Structure
    'possible time series Dictionary
    Friend TSCompareDef As Dictionary(Of String, structCompareDefinitionItem) = Nothing
    Friend TSTimeResult As List(Of Double) = Nothing

    ''' <summary>
    ''' Does nothing once unEdService is set, so repeated calls keep the first instance. Otherwise
    ''' it loads the assembly by the display name "sellaTia", walks its types and instantiates the
    ''' first one whose simple Name is exactly "unEdServis" (case-sensitive, namespace ignored)
    ''' through its public parameterless constructor.
    ''' </summary>
    Friend Sub CreateInstanceOfUnEdService()
        Try
            ' Create a new instance of the main engine
            If IsNothing(unEdService) Then
                ' Dynamically load the assembly containing the commands
                ' I done this to make future code modifications much easier
                Dim Asm = System.Reflection.Assembly.Load("sellaTia")
                If Not Asm Is Nothing Then
                    For Each Typ In Asm.GetTypes
                        ' are there any classes defined in this assembly 
                        ' which implement unEdServis? 
                        If String.Equals(Typ.Name, "unEdServis") Then
                            ' CreateInstance returns Object, and assigning it to the unEdServis
                            ' field relies on implicit narrowing conversion being allowed; Exit
                            ' For stops at the first matching type, so any later type with the
                            ' same name is ignored.
                            unEdService = Activator.CreateInstance(Typ)
                            Exit For
                        End If
                    Next
                    Asm = Nothing
                Else
                    MessageBox.Show("unEd.unEdServis not available", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:CreateInstanceOfUnEdService", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the chosen paths, or an empty list when the user cancels or an exception occurs.
    ''' WhatType 0 to 5 picks a localized filter string by key, and any other value leaves Filter
    ''' unset, so all files are listed. After OK the chosen file's folder is stored in both
    ''' strApplicationPath and ActiveDirectory, so the next open or save dialog starts in that
    ''' folder.
    ''' </summary>
    Friend Function ShowOpenFileDialogue(ByVal WhatType As Short, ByVal strTitle As String, ByVal boolMultiSelect As Boolean) As List(Of String)
        'write selected files to the list
        Dim lstToRet As New List(Of String)

        Dim ofdDialog As OpenFileDialog = Nothing
        Try
            'showing file dialog
            ofdDialog = New OpenFileDialog
            With ofdDialog
                .Title = strTitle
                .Multiselect = boolMultiSelect
                If WhatType = 0 Then
                    'mu, prf file type
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_filter_mu_prf")
                ElseIf WhatType = 1 Then
                    'filter for text files
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_filter_txt")
                ElseIf WhatType = 2 Then
                    'filter for xml files
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_filter_xml")
                ElseIf WhatType = 3 Then
                    'filter for EPANET files
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_filter_epanet_rpt")
                ElseIf WhatType = 4 Then
                    'filter for EPANET files
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_filter_epanet_enb")
                ElseIf WhatType = 5 Then
                    'filter for EPANET file
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_filter_epanet")
                End If
                ' FilterIndex is 1-based, so the first description and pattern pair of the
                ' localized filter is preselected.
                .FilterIndex = 1
                ' The dialog itself refuses names of files that do not exist, so each returned
                ' path pointed at an existing file when it was chosen.
                .CheckFileExists = True
                'check if some path is stored in the memory
                strApplicationPath = unEdService.ActiveDirectory
                If Not strApplicationPath.Length > 0 Then
                    strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                End If
                .InitialDirectory = strApplicationPath
            End With

            If ofdDialog.ShowDialog = DialogResult.OK Then
                'write selected files to the list
                If ofdDialog.Multiselect Then
                    'files select by SHIFT button
                    If ofdDialog.FileNames.Count > 0 Then
                        ' Copies FileNames in the order the dialog reports them; a single pick in
                        ' multiselect mode still yields a one-item list.
                        For i As Integer = 0 To ofdDialog.FileNames.Count - 1
                            lstToRet.Add(ofdDialog.FileNames(i))
                        Next
                    Else
                        lstToRet.Add(ofdDialog.FileName)
                    End If
                Else
                    'only first file without multiselect
                    lstToRet.Add(ofdDialog.FileName)
                End If
                'store actual path to file to memory
                strApplicationPath = My.Computer.FileSystem.GetFileInfo(ofdDialog.FileName).DirectoryName
                ' With several files selected FileName is the first of them, so the folder kept is
                ' that file's folder; GetFileInfo only builds path information and does not open
                ' the file.
                unEdService.ActiveDirectory = strApplicationPath
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:ShowOpenFileDialogue", ex)
        Finally
            ' Dispose sits in Finally, so the dialog's resources are released after OK, cancel and
            ' exceptions alike.
            If ofdDialog IsNot Nothing Then ofdDialog.Dispose()
        End Try

        Return lstToRet
    End Function

    ''' <summary>
    ''' Returns the full path typed or chosen, or an empty string on cancel or error. WhatType 0
    ''' selects the localized Excel 97 filter key and 1 the XML key; other values leave Filter
    ''' unset. The starting folder and the folder stored afterwards are handled as in
    ''' ShowOpenFileDialogue and share strApplicationPath and ActiveDirectory with it.
    ''' </summary>
    Friend Function ShowSaveFileDialogue(ByVal WhatType As Short, ByVal strTitle As String) As String
        Dim returned_path As String = ""
        Dim sfdDialog As SaveFileDialog = Nothing
        Try
            'showing file dialog
            sfdDialog = New SaveFileDialog
            With sfdDialog
                .Title = strTitle
                If WhatType = 0 Then
                    'excel file type
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_filter_excel_97")
                ElseIf WhatType = 1 Then
                    'xml file type
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_filter_xml")
                End If
                .FilterIndex = 1
                ' Must stay False so the user can name a file that does not exist yet; the dialog
                ' only returns the name and does not create the file.
                .CheckFileExists = False
                'check if some path is stored in the memory
                strApplicationPath = unEdService.ActiveDirectory
                If Not strApplicationPath.Length > 0 Then
                    strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                End If
                .InitialDirectory = strApplicationPath
            End With

            If sfdDialog.ShowDialog = DialogResult.OK Then
                'selected file path
                returned_path = sfdDialog.FileName
                'store actual path to file to memory
                strApplicationPath = My.Computer.FileSystem.GetFileInfo(returned_path).DirectoryName
                unEdService.ActiveDirectory = strApplicationPath
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:ShowOpenFileDialogue", ex)
        Finally
            If sfdDialog IsNot Nothing Then sfdDialog.Dispose()
        End Try
        Return returned_path
    End Function

    ''' <summary>
    ''' Builds a detached DataColumn typed as T with the given name and caption, for the caller to
    ''' add to a DataTable. max_length is applied only when T is String, checked through the type's
    ''' full name; for any other T, such as Double, the argument is ignored.
    ''' </summary>
    Friend Function GetNewColumn(Of T)(ByVal strName As String, ByVal strCaption As String, Optional ByVal max_length As Integer = 0) As DataColumn
        Dim col_new As New DataColumn()
        With col_new
            .DataType = GetType(T)
            .ColumnName = strName
            .Caption = strCaption
            If String.Equals(GetType(T).FullName, "System.String") Then
                .MaxLength = max_length
            End If
        End With
        Return col_new
    End Function

    ''' <summary>
    ''' Returns text, not a number. Input that already parses under the current culture without
    ''' thousands separators (so "0,5" under en-US is not 5) comes back unchanged. Otherwise ".",
    ''' "," and "#" are replaced in turn by the current culture's decimal separator until the text
    ''' parses. Replacements accumulate, so a failed attempt's substitution stays in the text for the
    ''' next one. Text that never parses is returned in its last, changed form.
    ''' </summary>
    Friend Function StringToNumber(ByVal strText As String) As String
        ' The target is the current culture's decimal separator, for example "," under cs-CZ or
        ' de-DE and "." under en-US; NumberStyles.Float below allows a sign, an exponent and one
        ' decimal point but no thousands separators.
        Dim strLocale As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        'possible strings to change
        Dim strArray() As String = {".", ",", "#"}
        Dim dblNum As Double = 0.0

        ' Worked example under a culture whose decimal separator is ",": "1.5" fails the first
        ' parse, replacing "." with "," gives "1,5", which parses, so "1,5" is returned. Under
        ' en-US, "1,5" fails, the "." pass leaves it unchanged, and the "," pass yields "1.5",
        ' which parses and ends the loop.
        If Not Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, dblNum) Then
            'no double value ...
            For i As Integer = 0 To strArray.Length - 1
                'change string from source string
                strText = strText.Replace(strArray(i), strLocale)
                'try to parse new string
                If Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, dblNum) Then Exit For
            Next
        End If

        Return strText
    End Function

    ''' <summary>
    ''' Reads unEdBOBO.xml from the service's application-data folder; when the file is absent
    ''' nothing changes and the defaults stay. Each child of the root is matched by element name and
    ''' its "value" attribute is read through GetElementAttributeValue; unknown names are ignored
    ''' and a repeated element overwrites the value set by an earlier one. A conversion that throws,
    ''' such as non-numeric TimeGap text, ends the loop through the Catch, so settings read before
    ''' it keep their new values and later ones keep their old values.
    ''' </summary>
    Friend Sub LoadApplicationSettings()
        Try
            Dim SpecialFolderPath As String = unEdService.GetDirectoryName_SpecialFolderApplicationData()
            Dim SettingsFile As String = My.Computer.FileSystem.CombinePath(SpecialFolderPath, "unEdBOBO.xml")
            If My.Computer.FileSystem.FileExists(SettingsFile) Then
                Dim xmlDoc As New Xml.XmlDocument()
                ' XmlDocument.Load throws on malformed XML; the Catch logs it and every setting
                ' keeps its current value.
                xmlDoc.Load(SettingsFile)

                Dim xmlNodeRoot As Xml.XmlNode = xmlDoc.DocumentElement
                Dim attrVal As String
                For i As Integer = 0 To xmlNodeRoot.ChildNodes.Count - 1
                    Select Case xmlNodeRoot.ChildNodes.Item(i).Name
                        Case "WaterLevelLimit"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                ' CInt parses with the current culture and rounds a fractional
                                ' value to the nearest even integer, so "10.5" under en-US becomes
                                ' 10 and "11.5" becomes 12.
                                WaterLevelLimit = CInt(attrVal)
                            Else
                                ' An empty or missing value attribute skips the element and keeps
                                ' the current value; Continue For here has the same effect as
                                ' leaving the Select, since nothing follows it in the loop body.
                                Continue For
                            End If
                        Case "DischargeLimit"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                ' StringToNumber first rewrites the separator to the current
                                ' culture's, so text saved under another culture still converts:
                                ' "1,07" read under en-US becomes "1.07" before CSng turns it into
                                ' 1.07.
                                DischargeLimit = CSng(StringToNumber(attrVal))
                            Else
                                Continue For
                            End If
                        Case "VelocityLimit"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                VelocityLimit = CSng(StringToNumber(attrVal))
                            Else
                                Continue For
                            End If
                        Case "TimeLimit"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                TimeLimit = CInt(attrVal)
                            Else
                                Continue For
                            End If
                        Case "TimeGap"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                TimeGap = CInt(attrVal)
                            Else
                                Continue For
                            End If
                        Case "LTSGap"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                LTSGap = CInt(attrVal)
                            Else
                                Continue For
                            End If
                        ' The element name WeirDilutionTimeStepShift differs from the field name;
                        ' SaveApplicationSettings writes the same element name, so a rename has to
                        ' change both places together.
                        Case "WeirDilutionTimeStepShift"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                WeirDilutionRateTimeStepShift = CSng(StringToNumber(attrVal))
                                ' Clamps the shift to the range -1.0 to 1.0: a stored 1.7 is read
                                ' as 1.0 and -3 as -1.0, while 0.25 passes unchanged.
                                If (WeirDilutionRateTimeStepShift > 1.0) Then WeirDilutionRateTimeStepShift = 1.0
                                If (WeirDilutionRateTimeStepShift < -1.0) Then WeirDilutionRateTimeStepShift = -1.0
                            Else
                                Continue For
                            End If
                        Case "boolBothSides"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                ' CBool accepts True or False in any letter case, matching what
                                ' Boolean.ToString writes in SaveApplicationSettings, and also
                                ' numeric text, where 0 gives False and any other number gives
                                ' True.
                                boolBothSides = CBool(attrVal)
                            Else
                                Continue For
                            End If
                        Case "ReleaseComObjectsFromMemory"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                ReleaseComObjectsFromMemory = CBool(attrVal)
                            Else
                                Continue For
                            End If
                        Case "EPANET_RCRadius"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                EPANET_RCRadius = CSng(StringToNumber(attrVal))
                            Else
                                Continue For
                            End If
                        Case "EPANET_RCPressure"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                EPANET_RCPressure = CSng(StringToNumber(attrVal))
                            Else
                                Continue For
                            End If
                        Case "EPANET_RCBuildingHeightColumn"
                            attrVal = GetElementAttributeValue(xmlNodeRoot.ChildNodes.Item(i), "value")
                            If attrVal.Length > 0 Then
                                ' Taken verbatim as a column name with no conversion; only an
                                ' empty attribute keeps the current name.
                                EPANET_RCBuildingHeightColumn = attrVal
                            Else
                                Continue For
                            End If
                    End Select
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:LoadApplicationSettings", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds unEdBOBO.xml from scratch: a declaration, an unEdBOBO root and one element per
    ''' setting carrying a "value" attribute, using the same twelve element names that
    ''' LoadApplicationSettings matches. Save overwrites any existing file. Numbers are formatted
    ''' with the current culture, so under a comma culture DischargeLimit is written as "1,07",
    ''' which LoadApplicationSettings can still read back through StringToNumber.
    ''' </summary>
    Friend Sub SaveApplicationSettings()
        Try
            Dim SpecialFolderPath As String = unEdService.GetDirectoryName_SpecialFolderApplicationData()
            Dim SettingsFile As String = My.Computer.FileSystem.CombinePath(SpecialFolderPath, "unEdBOBO.xml")

            Dim xmlDoc As New Xml.XmlDocument()
            Dim xmldecl As Xml.XmlDeclaration
            xmldecl = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
            ' The declaration names the encoding of Encoding.Default, and XmlDocument.Save writes
            ' the file in the encoding named by the declaration, so the file's bytes and its
            ' header agree.
            xmldecl.Encoding = System.Text.Encoding.Default.HeaderName
            xmlDoc.AppendChild(xmldecl)

            'create the root element
            Dim xmlRoot As Xml.XmlElement = xmlDoc.CreateElement("unEdBOBO")
            xmlDoc.AppendChild(xmlRoot)

            Dim elemItem As Xml.XmlElement = xmlDoc.CreateElement("WaterLevelLimit")
            elemItem.SetAttribute("value", WaterLevelLimit.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("DischargeLimit")
            elemItem.SetAttribute("value", DischargeLimit.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("VelocityLimit")
            elemItem.SetAttribute("value", VelocityLimit.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("TimeLimit")
            elemItem.SetAttribute("value", TimeLimit.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("TimeGap")
            elemItem.SetAttribute("value", TimeGap.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("LTSGap")
            elemItem.SetAttribute("value", LTSGap.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("WeirDilutionTimeStepShift")
            elemItem.SetAttribute("value", WeirDilutionRateTimeStepShift.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("boolBothSides")
            elemItem.SetAttribute("value", boolBothSides.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("ReleaseComObjectsFromMemory")
            elemItem.SetAttribute("value", ReleaseComObjectsFromMemory.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("EPANET_RCRadius")
            elemItem.SetAttribute("value", EPANET_RCRadius.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("EPANET_RCPressure")
            elemItem.SetAttribute("value", EPANET_RCPressure.ToString)
            xmlRoot.AppendChild(elemItem)

            elemItem = xmlDoc.CreateElement("EPANET_RCBuildingHeightColumn")
            elemItem.SetAttribute("value", EPANET_RCBuildingHeightColumn)
            xmlRoot.AppendChild(elemItem)

            'save xml file
            xmlDoc.Save(SettingsFile)
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:SaveApplicationSettings", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the named attribute's value, or String.Empty when the node is Nothing, has no
    ''' attributes or lacks that attribute. Callers such as LoadApplicationSettings therefore cannot
    ''' tell a missing attribute from an empty one and treat both as keeping the current value.
    ''' </summary>
    Friend Function GetElementAttributeValue(ByVal root As Xml.XmlNode, ByVal strAttributeName As String) As String
        Try
            If Not root Is Nothing AndAlso root.Attributes.Count > 0 Then
                Dim xmlAttr As Xml.XmlAttribute
                xmlAttr = root.Attributes.ItemOf(strAttributeName)
                If Not xmlAttr Is Nothing Then
                    Return xmlAttr.Value
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetElementAttributeValue", ex)
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Every logged error is tagged with the source "unEd.BOBO" and handed to the service, so
    ''' unEdService must already exist; AddInfo defaults to an empty string.
    ''' </summary>
    Friend Sub GlobalWriteError(ByVal ProcedureName As String, ByVal ex As Exception, Optional ByVal AddInfo As String = "")
        unEdService.ReportError("unEd.BOBO", ProcedureName, ex, AddInfo)
    End Sub

    ''' <summary>
    ''' Returns the "delka" value as Double, or NULL_VALUE when the cell is DBNull. Unlike
    ''' GetPipeCapacityFlow it does not check that the column exists first, so a table without
    ''' "delka" makes Item throw, which is logged before NULL_VALUE is returned.
    ''' </summary>
    Friend Function GetPipeLength(ByVal usek As sellaTia.TypeLib.IFeature) As Double
        Try
            If Not usek.DataRow.Item("delka").GetType Is GetType(System.DBNull) Then
                Return CDbl(usek.DataRow.Item("delka"))
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeLength", ex)
        End Try
        Return NULL_VALUE
    End Function

    ''' <summary>
    ''' Same pattern as GetPipeLength for the "vyska" column: DBNull gives NULL_VALUE, and a missing
    ''' column is logged and also gives NULL_VALUE.
    ''' </summary>
    Friend Function GetPipeProfileHeight(ByVal usek As sellaTia.TypeLib.IFeature) As Double
        Try
            If Not usek.DataRow.Item("vyska").GetType Is GetType(System.DBNull) Then
                Return CDbl(usek.DataRow.Item("vyska"))
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeProfileHeight", ex)
        End Try
        Return NULL_VALUE
    End Function

    ''' <summary>
    ''' Returns String.Empty rather than a sentinel when region_attribute is empty, the column is
    ''' absent or the cell is DBNull; because the column is checked first, none of these cases is
    ''' logged. A Nothing region_attribute throws on Length, is logged and also yields String.Empty.
    ''' </summary>
    Friend Function GetPipeRegionName(ByVal usek As sellaTia.TypeLib.IFeature, ByVal region_attribute As String) As String
        Try
            If region_attribute.Length > 0 Then
                If usek.DataRow.Table.Columns.Contains(region_attribute) Then
                    If Not usek.DataRow.Item(region_attribute).GetType Is GetType(System.DBNull) Then
                        Return CStr(usek.DataRow.Item(region_attribute))
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeRegionName", ex)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Resolves the pipe's FromConnection ID in the "k_uzel" table and returns Nothing when there
    ''' is no connection or its FeatureID is empty; GetPipeUpstreamLevel uses it for its fallback.
    ''' </summary>
    Friend Function GetPipeUpstreamNode(ByVal usek As sellaTia.TypeLib.IFeature) As sellaTia.TypeLib.IFeature
        Try
            If Not usek.FromConnection Is Nothing AndAlso usek.FromConnection.FeatureID.Length > 0 Then
                Return unEdService.Tables.Item("k_uzel").Feature(usek.FromConnection.FeatureID)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeUpstreamNode", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Mirror of GetPipeUpstreamNode through ToConnection, used by the fallback in
    ''' GetPipeDownstreamLevel.
    ''' </summary>
    Friend Function GetPipeDownstreamNode(ByVal usek As sellaTia.TypeLib.IFeature) As sellaTia.TypeLib.IFeature
        Try
            If Not usek.ToConnection Is Nothing AndAlso usek.ToConnection.FeatureID.Length > 0 Then
                Return unEdService.Tables.Item("k_uzel").Feature(usek.ToConnection.FeatureID)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeDownstreamNode", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Prefers the pipe's own "vtok" value. When that cell is DBNull and direct_value is False, it
    ''' falls back to the "dno" value of the upstream node; with direct_value True the fallback is
    ''' skipped and NULL_VALUE is returned. Example: vtok DBNull and upstream node dno 245.3 gives
    ''' 245.3; if that node's dno is DBNull too, the NULL_VALUE from GetNodeInvertLevel is passed
    ''' through.
    ''' </summary>
    Friend Function GetPipeUpstreamLevel(ByVal usek As sellaTia.TypeLib.IFeature, Optional ByVal direct_value As Boolean = False) As Double
        Try
            If Not usek.DataRow.Item("vtok").GetType Is GetType(System.DBNull) Then
                Return CDbl(usek.DataRow.Item("vtok"))
            ElseIf Not direct_value Then
                Dim tmp_uzel As sellaTia.TypeLib.IFeature = GetPipeUpstreamNode(usek)
                If Not tmp_uzel Is Nothing Then
                    Return GetNodeInvertLevel(tmp_uzel)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeUpstreamLevel", ex)
        End Try

        Return NULL_VALUE
    End Function

    ''' <summary>
    ''' Same rule as GetPipeUpstreamLevel, reading "vytok" and falling back to the downstream node's
    ''' "dno".
    ''' </summary>
    Friend Function GetPipeDownstreamLevel(ByVal usek As sellaTia.TypeLib.IFeature, Optional ByVal direct_value As Boolean = False) As Double
        Try
            If Not usek.DataRow.Item("vytok").GetType Is GetType(System.DBNull) Then
                Return CDbl(usek.DataRow.Item("vytok"))
            ElseIf Not direct_value Then
                Dim tmp_uzel As sellaTia.TypeLib.IFeature = GetPipeDownstreamNode(usek)
                If Not tmp_uzel Is Nothing Then
                    Return GetNodeInvertLevel(tmp_uzel)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeDownstreamLevel", ex)
        End Try

        Return NULL_VALUE
    End Function

    ''' <summary>
    ''' The column is checked with Columns.Contains first, so a table without "qkap" gives
    ''' NULL_VALUE quietly instead of a logged error; GetPipeCapacityVelocity and GetPipeFoulFlow
    ''' follow the same pattern for "vkap" and "qspl".
    ''' </summary>
    Friend Function GetPipeCapacityFlow(ByVal usek As sellaTia.TypeLib.IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("qkap") Then
                If Not usek.DataRow.Item("qkap").GetType Is GetType(System.DBNull) Then
                    Return CDbl(usek.DataRow.Item("qkap"))
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeCapacityFlow", ex)
        End Try
        Return NULL_VALUE
    End Function

    Friend Function GetPipeCapacityVelocity(ByVal usek As sellaTia.TypeLib.IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("vkap") Then
                If Not usek.DataRow.Item("vkap").GetType Is GetType(System.DBNull) Then
                    Return CDbl(usek.DataRow.Item("vkap"))
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeCapacityVelocity", ex)
        End Try
        Return NULL_VALUE
    End Function

    Friend Function GetPipeFoulFlow(ByRef usek As sellaTia.TypeLib.IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("qspl") Then
                If Not usek.DataRow.Item("qspl").GetType Is GetType(System.DBNull) Then
                    Return CDbl(usek.DataRow.Item("qspl"))
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeFoulFlow", ex)
        End Try
        Return NULL_VALUE
    End Function


    ''' <summary>
    ''' Writes value to "qspl", or DBNull when value is NULL_VALUE, which is also the default, so a
    ''' call with no value clears the cell. There is no Try block, so a missing column makes the
    ''' exception reach the caller. The other single-column setters up to SetPipeMPS_QHType, plus
    ''' SetNodeMaxWaterLevel, SetWeirFoulFlow and SetWeirDilutionRate, follow this same pattern for
    ''' their own columns.
    ''' </summary>
    Friend Sub SetPipeFoulFlow(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("qspl") = value
        Else
            usek.DataRow.Item("qspl") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetPipeFoulMinFlow(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("qsplmin") = value
        Else
            usek.DataRow.Item("qsplmin") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetPipeDailyAverageBaseFlow(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("q24") = value
        Else
            usek.DataRow.Item("q24") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetPipeFoulVelocity(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("vspl") = value
        Else
            usek.DataRow.Item("vspl") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetPipeFoulMinVelocity(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("vsplmin") = value
        Else
            usek.DataRow.Item("vsplmin") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetPipeMaxFlow(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("qmax") = value
        Else
            usek.DataRow.Item("qmax") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetPipeMaxVelocity(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("vmax") = value
        Else
            usek.DataRow.Item("vmax") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetPipeMaxUpstreamWaterLevel(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("hmax_h") = value
        Else
            usek.DataRow.Item("hmax_h") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetPipeMaxDownstreamWaterLevel(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("hmax_d") = value
        Else
            usek.DataRow.Item("hmax_d") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetPipeMPS_Q(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Integer = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("mps_q") = value
        Else
            usek.DataRow.Item("mps_q") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' The cell is converted with CDbl and then narrowed to the Integer return type, which rounds
    ''' half to even, so a stored 2.5 returns 2 and 3.5 returns 4; DBNull gives NULL_VALUE, and a
    ''' missing "mps_q" column is logged.
    ''' </summary>
    Friend Function GetPipeMPS_Q(ByRef usek As sellaTia.TypeLib.IFeature) As Integer
        Try
            If Not usek.DataRow.Item("mps_q").GetType Is GetType(System.DBNull) Then
                Return CDbl(usek.DataRow.Item("mps_q"))
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeMPS_Q", ex)
        End Try
        Return NULL_VALUE
    End Function

    Friend Sub SetPipeMPS_H(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Integer = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("mps_h") = value
        Else
            usek.DataRow.Item("mps_h") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Same conversion and fallbacks as GetPipeMPS_Q, for the "mps_h" column.
    ''' </summary>
    Friend Function GetPipeMPS_H(ByRef usek As sellaTia.TypeLib.IFeature) As Integer
        Try
            If Not usek.DataRow.Item("mps_h").GetType Is GetType(System.DBNull) Then
                Return CDbl(usek.DataRow.Item("mps_h"))
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeMPS_H", ex)
        End Try
        Return NULL_VALUE
    End Function

    Friend Sub SetPipeMPS_V(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Integer = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("mps_v") = value
        Else
            usek.DataRow.Item("mps_v") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetPipeMPS_QHType(ByRef usek As sellaTia.TypeLib.IFeature, Optional ByVal value As Integer = NULL_VALUE)
        If value <> NULL_VALUE Then
            usek.DataRow.Item("mps_qh") = value
        Else
            usek.DataRow.Item("mps_qh") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Reads the node's "dno" column; DBNull gives NULL_VALUE, which the pipe level getters pass on
    ''' unchanged when they use this as their fallback.
    ''' </summary>
    Friend Function GetNodeInvertLevel(ByVal uzel As sellaTia.TypeLib.IFeature) As Double
        Try
            If Not uzel.DataRow.Item("dno").GetType Is GetType(System.DBNull) Then
                Return CDbl(uzel.DataRow.Item("dno"))
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetNodeInvertLevel", ex)
        End Try
        Return NULL_VALUE
    End Function

    Friend Sub SetNodeMaxWaterLevel(ByRef uzel As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            uzel.DataRow.Item("hmax") = value
        Else
            uzel.DataRow.Item("hmax") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Writes "qmax" according to check_maximum. An empty cell always takes a non-sentinel value.
    ''' With check_maximum True the cell keeps a running maximum: stored 0.8 and value 0.5 leaves
    ''' 0.8, while value 1.2 replaces it, and NULL_VALUE changes nothing. With check_maximum False
    ''' any value overwrites and NULL_VALUE clears the cell. The "Is System.DBNull.Value" test works
    ''' because DBNull.Value is a single shared instance.
    ''' </summary>
    Friend Sub SetObjectMaxFlow(ByRef cs_ok As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE, Optional ByVal check_maximum As Boolean = False)
        If value <> NULL_VALUE Then
            If cs_ok.DataRow.Item("qmax") Is System.DBNull.Value Then
                'flowrate field is empty
                cs_ok.DataRow.Item("qmax") = value
            ElseIf check_maximum Then
                If value > CDbl(cs_ok.DataRow.Item("qmax")) Then
                    'value is greater
                    cs_ok.DataRow.Item("qmax") = value
                End If
            Else
                'can be smaller
                cs_ok.DataRow.Item("qmax") = value
            End If
        ElseIf Not check_maximum Then
            'set empty value
            cs_ok.DataRow.Item("qmax") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Writes "vcelk". With add_value True a new value is added to the stored one (stored 120 plus
    ''' value 30 stores 150) and NULL_VALUE leaves the cell untouched; with add_value False the
    ''' value overwrites and NULL_VALUE clears. An empty cell simply receives the value in either
    ''' mode, so accumulation can start from DBNull.
    ''' </summary>
    Friend Sub SetObjectTotalVolume(ByRef cs_ok As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE, Optional ByVal add_value As Boolean = False)
        If value <> NULL_VALUE Then
            If cs_ok.DataRow.Item("vcelk") Is System.DBNull.Value Then
                'total volume field is empty
                cs_ok.DataRow.Item("vcelk") = value
            ElseIf add_value Then
                'add value to existing value
                cs_ok.DataRow.Item("vcelk") = value + CDbl(cs_ok.DataRow.Item("vcelk"))
            Else
                'value exists, overwrite it
                cs_ok.DataRow.Item("vcelk") = value
            End If
        ElseIf Not add_value Then
            cs_ok.DataRow.Item("vcelk") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Same accumulate-or-overwrite rules as SetObjectTotalVolume, applied to the "n_vcelk" column.
    ''' </summary>
    Friend Sub SetObjectTotalInflowVolume(ByRef cs_ok As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE, Optional ByVal add_value As Boolean = False)
        If value <> NULL_VALUE Then
            If cs_ok.DataRow.Item("n_vcelk") Is System.DBNull.Value Then
                'total inlfow volume field is empty
                cs_ok.DataRow.Item("n_vcelk") = value
            ElseIf add_value Then
                'add value to existing value
                cs_ok.DataRow.Item("n_vcelk") = value + CDbl(cs_ok.DataRow.Item("n_vcelk"))
            Else
                'value exists, overwrite it
                cs_ok.DataRow.Item("n_vcelk") = value
            End If
        ElseIf Not add_value Then
            cs_ok.DataRow.Item("n_vcelk") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Same rules for "p_pocet" but with Integer arithmetic: CInt reads the stored count, so a
    ''' stored 3 plus value 2 stores 5.
    ''' </summary>
    Friend Sub SetObjectOverflowCount(ByRef cs_ok As sellaTia.TypeLib.IFeature, Optional ByVal value As Integer = NULL_VALUE, Optional ByVal add_value As Boolean = False)
        If value <> NULL_VALUE Then
            If cs_ok.DataRow.Item("p_pocet") Is System.DBNull.Value Then
                'total count field is empty
                cs_ok.DataRow.Item("p_pocet") = value
            ElseIf add_value Then
                'add value to existing value
                cs_ok.DataRow.Item("p_pocet") = value + CInt(cs_ok.DataRow.Item("p_pocet"))
            Else
                'value exists, overwrite it
                cs_ok.DataRow.Item("p_pocet") = value
            End If
        ElseIf Not add_value Then
            cs_ok.DataRow.Item("p_pocet") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Same accumulate-or-overwrite rules for "p_cas", with the sum computed as Double.
    ''' </summary>
    Friend Sub SetObjectOverflowTime(ByRef cs_ok As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE, Optional ByVal add_value As Boolean = False)
        If value <> NULL_VALUE Then
            If cs_ok.DataRow.Item("p_cas") Is System.DBNull.Value Then
                'total time field is empty
                cs_ok.DataRow.Item("p_cas") = value
            ElseIf add_value Then
                'add value to existing value
                cs_ok.DataRow.Item("p_cas") = value + CDbl(cs_ok.DataRow.Item("p_cas"))
            Else
                'value exists, overwrite it
                cs_ok.DataRow.Item("p_cas") = value
            End If
        ElseIf Not add_value Then
            cs_ok.DataRow.Item("p_cas") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Running-maximum logic identical to SetObjectMaxFlow, kept in the "p_qmax" column.
    ''' </summary>
    Friend Sub SetPumpMaxEmergencyOverflow(ByRef cs As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE, Optional ByVal check_maximum As Boolean = False)
        If value <> NULL_VALUE Then
            If cs.DataRow.Item("p_qmax") Is System.DBNull.Value Then
                'emergency outflow field is empty
                cs.DataRow.Item("p_qmax") = value
            ElseIf check_maximum Then
                If value > CDbl(cs.DataRow.Item("p_qmax")) Then
                    'value is greater
                    cs.DataRow.Item("p_qmax") = value
                End If
            Else
                'can be smaller
                cs.DataRow.Item("p_qmax") = value
            End If
        ElseIf Not check_maximum Then
            'set empty value
            cs.DataRow.Item("p_qmax") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Accumulate-or-overwrite logic identical to SetObjectTotalVolume, kept in the "p_vcelk"
    ''' column.
    ''' </summary>
    Friend Sub SetPumpTotalEmergencyOverflowVolume(ByRef cs As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE, Optional ByVal add_value As Boolean = False)
        If value <> NULL_VALUE Then
            If cs.DataRow.Item("p_vcelk") Is System.DBNull.Value Then
                'total volume field is empty
                cs.DataRow.Item("p_vcelk") = value
            ElseIf add_value Then
                'add value to existing value
                cs.DataRow.Item("p_vcelk") = value + CDbl(cs.DataRow.Item("p_vcelk"))
            Else
                'value exists, overwrite it
                cs.DataRow.Item("p_vcelk") = value
            End If
        ElseIf Not add_value Then
            cs.DataRow.Item("p_vcelk") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Returns the integer in "c_vypocet_typ", or -1 rather than NULL_VALUE when the column is
    ''' absent, the cell is DBNull or conversion fails, so callers have to test for -1.
    ''' </summary>
    Friend Function GetWeirCalcType(ByVal ok As sellaTia.TypeLib.IFeature) As Integer
        Try
            If ok.DataRow.Table.Columns.Contains("c_vypocet_typ") Then
                If Not ok.DataRow.Item("c_vypocet_typ").GetType Is GetType(System.DBNull) Then
                    Return CInt(ok.DataRow.Item("c_vypocet_typ"))
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetWeirCalcType", ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Applies the rules of SetObjectMaxFlow to "qpokr" and reports whether the cell was written.
    ''' Example with check_maximum True and a stored 0.4: value 0.3 returns False and keeps 0.4,
    ''' value 0.6 is stored and returns True, and NULL_VALUE returns False. With check_maximum False
    ''' every call writes and returns True.
    ''' </summary>
    Friend Function SetWeirContFlow(ByRef ok As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE, Optional ByVal check_maximum As Boolean = False) As Boolean
        Dim BSetted As Boolean = False
        If value <> NULL_VALUE Then
            If ok.DataRow.Item("qpokr") Is System.DBNull.Value Then
                'first peak value
                ok.DataRow.Item("qpokr") = value
                BSetted = True
            ElseIf check_maximum Then
                If value > CDbl(ok.DataRow.Item("qpokr")) Then
                    'actual peak value is lower than new one
                    ok.DataRow.Item("qpokr") = value
                    BSetted = True
                End If
            Else
                ok.DataRow.Item("qpokr") = value
                BSetted = True
            End If
        ElseIf Not check_maximum Then
            'set null value
            ok.DataRow.Item("qpokr") = System.DBNull.Value
            BSetted = True
        End If

        Return BSetted
    End Function

    Friend Sub SetWeirFoulFlow(ByRef ok As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            ok.DataRow.Item("qspl") = value
        Else
            ok.DataRow.Item("qspl") = System.DBNull.Value
        End If
    End Sub

    Friend Sub SetWeirDilutionRate(ByRef ok As sellaTia.TypeLib.IFeature, Optional ByVal value As Double = NULL_VALUE)
        If value <> NULL_VALUE Then
            ok.DataRow.Item("mred") = value
        Else
            ok.DataRow.Item("mred") = System.DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Starts from the feature's FromConnection node and looks first for enabled "k_usek" pipes
    ''' that begin there, and only when none exist, for enabled "k_otvor" orifices. The first query
    ''' that finds anything is returned whole, so pipes take precedence and the two kinds are not
    ''' mixed. Returns Nothing when there is no from-node or neither query finds a match.
    ''' </summary>
    Friend Function GetPipeOrificeLeadingFromWeirPump(ByVal ok_cs As sellaTia.TypeLib.IFeature) As List(Of sellaTia.TypeLib.IFeature)
        Try
            Dim retLineList As List(Of sellaTia.TypeLib.IFeature)
            If Not ok_cs.FromConnection Is Nothing AndAlso ok_cs.FromConnection.FeatureID.Length > 0 Then
                'get pipes leading from the connected node
                Dim pipeTable As sellaTia.TypeLib.IFeatureTable = unEdService.Tables.Item("k_usek")
                Dim orificeTable As sellaTia.TypeLib.IFeatureTable = unEdService.Tables.Item("k_otvor")
                retLineList = Nothing
                ' Single quotes in the ID are doubled so the whole ID stays inside the quoted
                ' literal of the filter expression.
                retLineList = pipeTable.SelectFeatures(String.Format("ENABLED=True and FROM_FEATURE_ID='{0}'", ok_cs.FromConnection.FeatureID.Replace("'", "''")))
                If Not retLineList Is Nothing AndAlso retLineList.Count > 0 Then
                    'return pipe candidate
                    Return retLineList
                End If
                'get orifices leading from the connected node
                retLineList = orificeTable.SelectFeatures(String.Format("ENABLED=True and FROM_FEATURE_ID='{0}'", ok_cs.FromConnection.FeatureID.Replace("'", "''")))
                If Not retLineList Is Nothing AndAlso retLineList.Count > 0 Then
                    'return orifices candidate
                    Return retLineList
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeOrificeLeadingFromWeirPump", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Gathers every enabled line feature, from all edge tables of the "kanal" system, whose
    ''' TO_FEATURE_ID equals this feature's FromConnection node, that is, every line ending at the
    ''' node this feature starts from; results are appended in table order. Returns an empty list
    ''' when nothing matches, but Nothing when there is no from-node or no line tables are found,
    ''' since Count on Nothing throws and the Catch logs it.
    ''' </summary>
    Friend Function GetPipeOrificeWeirPumpLeadingInto(ByVal ok_cs As sellaTia.TypeLib.IFeature) As List(Of sellaTia.TypeLib.IFeature)
        Try
            If Not ok_cs.FromConnection Is Nothing AndAlso ok_cs.FromConnection.FeatureID.Length > 0 Then
                'get list of line features
                Dim arrLineTables As List(Of String) = GetListOfLineSystemFeatureTableNames()
                Dim FeatureList As IEnumerable(Of sellaTia.TypeLib.IFeature) = Nothing
                Dim ReturnedList As New List(Of sellaTia.TypeLib.IFeature)
                For t As Integer = 0 To arrLineTables.Count - 1
                    'find all features with ID = ID of "from" node
                    FeatureList = unEdService.Tables(arrLineTables(t)).SelectFeatures(String.Format("ENABLED=True and TO_FEATURE_ID='{0}'", ok_cs.FromConnection.FeatureID.Replace("'", "''")))
                    If Not FeatureList Is Nothing AndAlso FeatureList.Count > 0 Then
                        'pipe(s) must ends in node
                        ReturnedList.AddRange(FeatureList)
                    End If
                Next
                Return ReturnedList
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetPipeOrificeWeirPumpLeadingInto", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the line feature's ToConnection node and returns the enabled "k_usek" pipes starting
    ''' there, ignoring every other line table; returns Nothing rather than an empty list when none
    ''' match or the feature has no to-node.
    ''' </summary>
    Friend Function GetDownstreamConnectedPipeOnly(ByVal line_feature As sellaTia.TypeLib.IFeature) As List(Of sellaTia.TypeLib.IFeature)
        Try
            If Not line_feature.ToConnection Is Nothing AndAlso line_feature.ToConnection.FeatureID.Length > 0 Then
                Dim tmpList As List(Of sellaTia.TypeLib.IFeature) = unEdService.Tables.Item("k_usek").SelectFeatures(String.Format("ENABLED=True and FROM_FEATURE_ID='{0}'", line_feature.ToConnection.FeatureID.Replace("'", "''")))
                If Not tmpList Is Nothing AndAlso tmpList.Count > 0 Then
                    Return tmpList
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:GetDownstreamConnectedPipeOnly", ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps only those "kanal" tables whose FeatureType is Edge, in their original order. Returns
    ''' Nothing, not an empty list, when the system has no tables or none of them are edges, so
    ''' callers must check for Nothing.
    ''' </summary>
    Friend Function GetListOfLineSystemFeatureTableNames() As List(Of String)
        'separate sewer pipe feature tables from all line system feature tables
        Dim arrPolyTables As List(Of String) = unEdService.GetListOfSystemFeatureTableNames("kanal")
        If Not arrPolyTables Is Nothing AndAlso arrPolyTables.Count > 0 Then
            Dim lst_line_tables As List(Of String) = Nothing
            For t As Integer = 0 To arrPolyTables.Count - 1
                If unEdService.Tables(arrPolyTables.Item(t)).FeatureType = enumFeatureType.Edge Then
                    If lst_line_tables Is Nothing Then
                        lst_line_tables = New List(Of String)
                    End If
                    lst_line_tables.Add(arrPolyTables.Item(t))
                End If
            Next
            If Not lst_line_tables Is Nothing AndAlso lst_line_tables.Count > 0 Then
                Return lst_line_tables
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Euclidean distance in the XY plane, or in space when Use3D is True: from (0,0,0) to (3,4,12)
    ''' gives 5 in 2D and 13 in 3D.
    ''' </summary>
    Friend Function PointToPointDistance(ByVal p1 As sellaTia.TypeLib.unEdPoint, ByVal p2 As sellaTia.TypeLib.unEdPoint, Optional ByVal Use3D As Boolean = False) As Double
        Dim fRes As Double = (p1.X - p2.X) ^ 2 + (p1.Y - p2.Y) ^ 2
        If Use3D Then
            fRes = fRes + (p1.Z - p2.Z) ^ 2
        End If
        Return Math.Sqrt(fRes)
    End Function

    ''' <summary>
    ''' Tests each consecutive segment of the polyline against the single segment from (Line_x(0),
    ''' Line_y(0)) to (Line_x(1), Line_y(1)) and appends every hit to Ix and Iy, which must already
    ''' exist and are not cleared first. Endpoints count as hits, so a line passing exactly through
    ''' an inner polyline vertex is reported twice, once for each segment meeting there. Returns
    ''' True when at least one hit was found; a polyline of fewer than two points returns False.
    ''' </summary>
    Friend Function FindIntersectionPoints(ByVal Pline_x As List(Of Double), ByVal Pline_y As List(Of Single), _
    ByVal Line_x As Double(), ByVal Line_y As Single(), _
    ByRef Ix As List(Of Double), ByRef Iy As List(Of Single)) As Boolean
        Dim retVal As Boolean = False

        Dim x As Double = 0.0
        Dim y As Double = 0.0
        For i As Integer = 0 To Pline_x.Count - 2
            If (Inner_IntersectionOfTwoLines(Pline_x(i), Pline_y(i), Pline_x(i + 1), Pline_y(i + 1), Line_x(0), Line_y(0), Line_x(1), Line_y(1), x, y, True)) Then
                Ix.Add(x)
                ' Pline_y values are Single and widen to Double for the test; the Y of each hit is
                ' narrowed back to Single before it is stored.
                Iy.Add(CSng(y))
                retVal = True
            End If
        Next

        Return retVal
    End Function

    ''' <summary>
    ''' Array and Double version of the same search with identical rules; here the Y values stay
    ''' Double throughout.
    ''' </summary>
    Friend Function FindIntersectionPoints(ByVal Pline_x As Double(), ByVal Pline_y As Double(), _
    ByVal Line_x As Double(), ByVal Line_y As Double(), _
    ByRef Ix As List(Of Double), ByRef Iy As List(Of Double)) As Boolean
        Dim retVal As Boolean = False

        Dim x As Double = 0.0
        Dim y As Double = 0.0
        For i As Integer = 0 To Pline_x.Length - 2
            If (Inner_IntersectionOfTwoLines(Pline_x(i), Pline_y(i), Pline_x(i + 1), Pline_y(i + 1), Line_x(0), Line_y(0), Line_x(1), Line_y(1), x, y, True)) Then
                Ix.Add(x)
                Iy.Add(y)
                retVal = True
            End If
        Next

        Return retVal
    End Function

    ' Find the intersection of the segment defined by points A, B and C, D.
    Private Function Inner_IntersectionOfTwoLines( _
        ByVal start1x As Double, ByVal start1y As Double, _
        ByVal end1x As Double, ByVal end1y As Double, _
        ByVal start2x As Double, ByVal start2y As Double, _
        ByVal end2x As Double, ByVal end2y As Double, _
        ByRef intersectx As Double, _
        ByRef intersecty As Double, _
        Optional ByVal including_vertexes As Boolean = True) As Boolean
        ' Get the segments' parameters.
        Dim dx12 As Double = end1x - start1x
        ' dx12, dy12 is the direction of the first segment (start1 to end1) and dx34, dy34 that of
        ' the second, so points on them are start1 + t1·(dx12, dy12) and start2 + t2·(dx34, dy34),
        ' with each segment covered by t from 0 to 1.
        Dim dy12 As Double = end1y - start1y
        Dim dx34 As Double = end2x - start2x
        Dim dy34 As Double = end2y - start2y

        ' Solve for Intersection Point between two segments
        ' Solve for t1 and t2
        ' * P1  = P3 + t2 (P4-P4)
        ' * P2  = P1 + t2 (P2-P1)
        ' Legnth Scale is determined ny r = |AB| / |CD|
        ' Therefore with d = (Ay-Cy)(Dx-Cx)-(Ax-Cx)(Dy-Cy) and denom = (Bx-AX)(Dy-Cy)-(By-Ay)(Dx-Cx)
        ' d can be redifined as d = (Cx-Ax)(Dy-Cy)-(Cy-Ay)(Dx-Cx)
        ' t1 = d/denom and t2 = d/denom

        'Calculate descriminate:
        ' D = (e2-s2)x(e1-s1)-(e2-s2)x(e1-s1)
        Dim denominator As Double = (dx12 * dy34 - dy12 * dx34)

        'Parallel (or identical) if discriminate = 0; otherwise calcualte using determinant quotient formula:
        If (denominator <> 0) Then
            ' Cross products solve start1 + t1·d12 = start2 + t2·d34 for both parameters. Example:
            ' (0,0)-(2,2) against (0,2)-(2,0) gives denominator -8, t1 = -4 / -8 = 0.5 and t2 =
            ' 0.5, so the point is (1,1).
            Inner_IntersectionOfTwoLines = False
            Dim t1 As Double = ((start1y - start2y) * dx34 - (start1x - start2x) * dy34) / denominator
            Dim t2 As Double = ((start1y - start2y) * dx12 - (start1x - start2x) * dy12) / denominator
            ' The point is computed on the infinite lines before the range checks, so intersectx
            ' and intersecty are overwritten even when the function returns False and are
            ' meaningful only on True; when the denominator is zero they keep the caller's values.
            intersectx = start1x + t1 * dx12
            intersecty = start1y + t1 * dy12
            ' With including_vertexes True a parameter of exactly 0 or 1, a segment endpoint,
            ' counts as a hit; with False only interior crossings count. Both callers in this
            ' module pass True.
            If (including_vertexes) Then
                If ((t1 >= 0.0) AndAlso t1 <= 1.0) Then
                    If ((t2 >= 0.0) AndAlso t2 <= 1.0) Then
                        'Found the INTERSECTION point (P) on both segments!
                        Inner_IntersectionOfTwoLines = True
                    End If
                End If
            Else
                If ((t1 > 0.0) AndAlso (t1 < 1.0)) Then
                    If ((t2 > 0.0) AndAlso (t2 < 1.0)) Then
                        'Found the INTERSECTION point (P) on both segments!
                        Inner_IntersectionOfTwoLines = True
                    End If
                End If
            End If
        Else
            ' Parallel and collinear pairs, overlapping collinear segments included, are reported
            ' as no intersection.
            Inner_IntersectionOfTwoLines = False
        End If
    End Function

    ''' <summary>
    ''' Returns the new sheet, or Nothing when creating it failed; the DockContent returned by
    ''' ShowFreeDockedForm is converted to sellaTiaBOBOSheet implicitly.
    ''' </summary>
    Friend Function ShowFreeDockedSheetForm() As sellaTiaBOBOSheet
        Return ShowFreeDockedForm("unEdBOBOSheet")
    End Function

    ''' <summary>
    ''' Creates the form named by form_type, where only "unEdBOBOSheet" is known and any other value
    ''' shows nothing and returns Nothing, shows it in the main dock panel and titles it with the
    ''' panel's document count read after Show. Layout is suspended first and resumed in Finally, so
    ''' it is resumed even when creating or showing the form throws.
    ''' </summary>
    Private Function ShowFreeDockedForm(ByVal form_type As String) As WeifenLuo.WinFormsUI.Docking.DockContent
        Dim frmTmpForm As WeifenLuo.WinFormsUI.Docking.DockContent = Nothing
        Dim mfMain As Form = unEdService.GetMainForm()
        Dim mdpMain As WeifenLuo.WinFormsUI.Docking.DockPanel = unEdService.GetMainDockPanel()
        Try
            mdpMain.SuspendLayout(True)
            Select Case form_type
                Case "unEdBOBOSheet"
                    frmTmpForm = New sellaTiaBOBOSheet()
            End Select
            If Not frmTmpForm Is Nothing Then
                ' No MdiParent: DockPanelSuite 3 takes it off again as it shows the window, which throws under Mono.
                frmTmpForm.ShowIcon = True
                frmTmpForm.Show(mdpMain)
                frmTmpForm.Text = String.Format("unEdBOBOSheet doc:{0}", mdpMain.DocumentsCount)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMain:ShowFreeDockedSheetForm", ex)
        Finally
            mdpMain.ResumeLayout(True, True)
        End Try
        Return frmTmpForm
    End Function

    ''' <summary>
    ''' Sets the form caption from the key "unEd.BOBO.&lt;form type name&gt;.Text", then hands each
    ''' top-level control to UpdateControl, which recurses into containers. The caption takes
    ''' whatever the lookup returns, unlike the tool-strip helpers, which keep the old text when the
    ''' result equals the key.
    ''' </summary>
    Friend Sub UpdateLanguageOfForm(ByRef frmForm As System.Windows.Forms.Form)
        frmForm.Text = unEdService.GetLanguageCorrectTextOfItem(String.Format("unEd.BOBO.{0}.Text", frmForm.GetType.Name))
        For Each ctlControl As Control In frmForm.Controls
            UpdateControl(frmForm.GetType.Name, ctlControl)
        Next
    End Sub

    Friend Sub UpdateControl(ByVal form_name As String, ByRef c As Control)
        ' Matches exact runtime types with Is, so a control whose class derives from Button, Panel
        ' or another listed type matches no branch and stays untranslated, together with its
        ' children. Keys take the form "unEd.BOBO.<form>.<control name>.Text"; GroupBox and
        ' TabPage get their own text and then recurse, while plain containers only recurse.
        If c.GetType Is GetType(System.Windows.Forms.Button) _
        OrElse c.GetType Is GetType(System.Windows.Forms.Label) _
        OrElse c.GetType Is GetType(System.Windows.Forms.CheckBox) _
        OrElse c.GetType Is GetType(System.Windows.Forms.RadioButton) Then
            c.Text = unEdService.GetLanguageCorrectTextOfItem(String.Format("unEd.BOBO.{0}.{1}.Text", form_name, c.Name))
        ElseIf c.GetType Is GetType(System.Windows.Forms.GroupBox) _
        OrElse c.GetType Is GetType(System.Windows.Forms.TabPage) Then
            c.Text = unEdService.GetLanguageCorrectTextOfItem(String.Format("unEd.BOBO.{0}.{1}.Text", form_name, c.Name))
            For Each ctlSubControl As Control In c.Controls
                UpdateControl(form_name, ctlSubControl)
            Next
        ElseIf c.GetType Is GetType(System.Windows.Forms.Panel) _
        OrElse c.GetType Is GetType(System.Windows.Forms.SplitContainer) _
        OrElse c.GetType Is GetType(System.Windows.Forms.SplitterPanel) _
        OrElse c.GetType Is GetType(System.Windows.Forms.TableLayoutPanel) Then
            For Each ctlSubControl As Control In c.Controls
                UpdateControl(form_name, ctlSubControl)
            Next
        ElseIf c.GetType Is GetType(System.Windows.Forms.DataGridView) Then
            ' Only DataGridViewTextBoxColumn headers are translated, keyed by the column Name with
            ' a HeaderText suffix; other column types keep their headers.
            For Each oColumn As DataGridViewColumn In CType(c, DataGridView).Columns
                If oColumn.GetType Is GetType(System.Windows.Forms.DataGridViewTextBoxColumn) Then
                    CType(oColumn, DataGridViewTextBoxColumn).HeaderText = unEdService.GetLanguageCorrectTextOfItem(String.Format("unEd.BOBO.{0}.{1}.HeaderText", form_name, oColumn.Name))
                End If
            Next
        ElseIf c.GetType Is GetType(System.Windows.Forms.TabControl) Then
            ' Each TabPage goes back through UpdateControl, where the TabPage branch sets its text
            ' and recurses into its controls.
            For Each oTabPage As System.Windows.Forms.TabPage In CType(c, TabControl).TabPages
                UpdateControl(form_name, oTabPage)
            Next
        ElseIf c.GetType Is GetType(System.Windows.Forms.MenuStrip) OrElse c.GetType Is GetType(System.Windows.Forms.ContextMenuStrip) Then
            Dim tsi As ToolStripMenuItem
            ' Only top-level ToolStripMenuItem entries are passed on; UpdateMenuItem then walks
            ' their drop-down items itself, while separators and other item types are skipped.
            For i As Integer = 0 To CType(c, ToolStrip).Items.Count - 1
                If CType(c, ToolStrip).Items(i).GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                    tsi = CType(CType(c, ToolStrip).Items(i), ToolStripMenuItem)
                    UpdateMenuItem(form_name, tsi)
                End If
            Next
        ElseIf c.GetType Is GetType(System.Windows.Forms.ToolStrip) Then
            ' A plain ToolStrip translates only ToolStripButton and ToolStripLabel items, matched
            ' by exact type; drop-down buttons and other item kinds keep their designer text.
            For i As Integer = 0 To CType(c, ToolStrip).Items.Count - 1
                If CType(c, ToolStrip).Items(i).GetType Is GetType(System.Windows.Forms.ToolStripButton) Then
                    Dim tsb As ToolStripButton = CType(CType(c, ToolStrip).Items(i), ToolStripButton)
                    UpdateButtonItem(form_name, tsb)
                ElseIf CType(c, ToolStrip).Items(i).GetType Is GetType(System.Windows.Forms.ToolStripLabel) Then
                    Dim tsb As ToolStripLabel = CType(CType(c, ToolStrip).Items(i), ToolStripLabel)
                    UpdateLabelItem(form_name, tsb)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Looks up Text and ToolTipText separately and assigns each only when the returned string
    ''' differs from its lookup key, treating an echoed key as no translation, so designer text
    ''' stays for untranslated entries.
    ''' </summary>
    Friend Sub UpdateButtonItem(ByVal form_name As String, ByRef tsb As ToolStripButton)
        'caption
        Dim strLookupString As String = String.Format("unEd.BOBO.{0}.{1}.Text", form_name, tsb.Name)
        Dim strValue As String = unEdService.GetLanguageCorrectTextOfItem(strLookupString)
        If Not String.Equals(strValue, strLookupString) Then
            tsb.Text = strValue
        End If

        'other text properties
        strLookupString = String.Format("unEd.BOBO.{0}.{1}.ToolTipText", form_name, tsb.Name)
        strValue = unEdService.GetLanguageCorrectTextOfItem(strLookupString)
        If Not String.Equals(strValue, strLookupString) Then
            tsb.ToolTipText = strValue
        End If
    End Sub

    ''' <summary>
    ''' Same rule as UpdateButtonItem, applied to a ToolStripLabel.
    ''' </summary>
    Friend Sub UpdateLabelItem(ByVal form_name As String, ByRef tsb As ToolStripLabel)
        'caption
        Dim strLookupString As String = String.Format("unEd.BOBO.{0}.{1}.Text", form_name, tsb.Name)
        Dim strValue As String = unEdService.GetLanguageCorrectTextOfItem(strLookupString)
        If Not String.Equals(strValue, strLookupString) Then
            tsb.Text = strValue
        End If

        'other text properties
        strLookupString = String.Format("unEd.BOBO.{0}.{1}.ToolTipText", form_name, tsb.Name)
        strValue = unEdService.GetLanguageCorrectTextOfItem(strLookupString)
        If Not String.Equals(strValue, strLookupString) Then
            tsb.ToolTipText = strValue
        End If
    End Sub

    ''' <summary>
    ''' A translated caption also clears ToolTipText, so a translated menu item keeps no designer
    ''' tooltip next to its localized caption, while an untranslated item keeps both. Recurses
    ''' depth-first through drop-down items that are ToolStripMenuItem, all under the same form
    ''' name.
    ''' </summary>
    Public Sub UpdateMenuItem(ByVal form_name As String, ByRef tsi As ToolStripMenuItem)
        'caption
        Dim strLookupString As String = String.Format("unEd.BOBO.{0}.{1}.Text", form_name, tsi.Name)
        Dim strValue As String = unEdService.GetLanguageCorrectTextOfItem(strLookupString)
        If Not String.Equals(strValue, strLookupString) Then
            tsi.Text = strValue
            tsi.ToolTipText = String.Empty
        End If

        'childs
        If tsi.HasDropDownItems Then
            For s As Integer = 0 To tsi.DropDownItems.Count - 1
                If tsi.DropDownItems.Item(s).GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                    UpdateMenuItem(form_name, CType(tsi.DropDownItems.Item(s), ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps a series type to the kind of object it belongs to: MOUSE node water level and the four
    ''' EPANET node series give Node, MOUSE catchment runoff gives Catchment, and every other value,
    ''' such as EPANET_LinkHeadloss (112) or MOUSE_LinkDischarge (20), falls to Link. Weir, Pump and
    ''' Orifice are never returned here.
    ''' </summary>
    Public Function GetStructTypeFromTSType(ByVal etst As enumTSType) As enumStructType
        Dim retType As enumStructType = enumStructType.Node
        Select Case etst
            Case enumTSType.MOUSE_NodeWaterLevel
                retType = enumStructType.Node
            Case enumTSType.MOUSE_CatchmentTotalRunoff
                retType = enumStructType.Catchment
            Case enumTSType.EPANET_NodeDemand, enumTSType.EPANET_NodeHead, enumTSType.EPANET_NodePressure, enumTSType.EPANET_NodeWaterQuality
                retType = enumStructType.Node
            Case Else
                retType = enumStructType.Link
        End Select
        Return retType
    End Function

    ''' <summary>
    ''' Point tables give Node, and polygon tables give Catchment. Line tables are
    ''' told apart by table name, with unknown line tables treated as Link. Any other feature type
    ''' keeps the Node default.
    ''' </summary>
    Public Function GetStructTypeFromFeature(ByVal fStruct As sellaTia.TypeLib.IFeature) As enumStructType
        Dim retType As enumStructType = enumStructType.Node
        If fStruct.Parent.FeatureType = enumFeatureType.Point Then
            retType = enumStructType.Node
        ElseIf fStruct.Parent.FeatureType = enumFeatureType.Edge Then
            ' Table names are compared with String.Equals, which is case-sensitive, so a table
            ' named "K_USEK" would fall through to the generic Link branch.
            If fStruct.Parent.Name.Equals("k_usek") Then
                retType = enumStructType.Link
            ElseIf fStruct.Parent.Name.Equals("k_preliv") Then
                retType = enumStructType.Weir
            ElseIf fStruct.Parent.Name.Equals("k_cerpadlo") Then
                retType = enumStructType.Pump
            ElseIf fStruct.Parent.Name.Equals("k_otvor") Then
                retType = enumStructType.Orifice
            Else
                retType = enumStructType.Link
            End If
        ElseIf fStruct.Parent.FeatureType = enumFeatureType.Region Then
            retType = enumStructType.Catchment
        End If
        Return retType
    End Function

    ''' <summary>
    ''' Widens each Single to Double in order, and an empty list gives a zero-length array. Widening
    ''' keeps the Single's binary value, so 0.1F becomes 0.100000001490116 rather than 0.1.
    ''' </summary>
    Public Function GetDoubleArrayFromListOfSingle(ByVal ts_data As List(Of Single)) As Double()
        Dim arr_data(ts_data.Count - 1) As Double
        For i As Integer = 0 To ts_data.Count - 1
            arr_data(i) = ts_data(i)
        Next
        Return arr_data
    End Function

    ''' <summary>
    ''' Values are grouped by engine and object: 1 to 50 for MOUSE and 100 to 113 for EPANET, with
    ''' EPANET node series at 100 to 103 and link series at 110 to 113. GetStructTypeFromTSType
    ''' picks members by name, not by range.
    ''' </summary>
    Friend Enum enumTSType
        MOUSE_NodeWaterLevel = 1
        MOUSE_LinkUpstrWaterLevel = 10
        MOUSE_LinkDwnstrWaterLevel = 11
        MOUSE_LinkDischarge = 20
        MOUSE_LinkVelocity = 21
        MOUSE_CatchmentTotalRunoff = 50
        EPANET_NodeDemand = 100
        EPANET_NodeHead = 101
        EPANET_NodePressure = 102
        EPANET_NodeWaterQuality = 103
        EPANET_LinkFlow = 110
        EPANET_LinkVelocity = 111
        EPANET_LinkHeadloss = 112
        EPANET_LinkWaterQuality = 113
    End Enum

    ''' <summary>
    ''' Catchment is 10, apart from the element kinds 0 to 4; together with a name this type forms
    ''' the structTSLocation key of TSDataResult.
    ''' </summary>
    Friend Enum enumStructType
        Node = 0
        Link = 1
        Weir = 2
        Pump = 3
        Orifice = 4
        Catchment = 10
    End Enum

    ''' <summary>
    ''' Each event's start and end are kept both as DateTime and as Double, in separate fields that
    ''' this module does not convert between.
    ''' </summary>
    Friend Structure structEvents
        Public StartDateTime As DateTime
        Public EndDateTime As DateTime
        Public StartDouble As Double
        Public EndDouble As Double
    End Structure
End Module
