Imports sellaTia
Imports System.Xml
Class sellaTiaObvebexLongProfDXF
    Private m_ListOfLPFormatFileNames As List(Of String)
    Private Sub sellaTiaObvebexLongProfDXF_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        sellaTiaObvebexMain.UpdateLanguageOfForm(Me)
        'disable the input for the maximum length of the long profile during initialization
        lblDXFMaxLength.Enabled = chbDXFCutLongProf.Checked
        txtDXFMaxLength.Enabled = chbDXFCutLongProf.Checked
        'add items to the combobox CBDXFPattern
        FillComboItems()
    End Sub

    Private Sub btnDXFApply_Click(sender As System.Object, e As System.EventArgs) Handles btnDXFApply.Click
        Dim lMaxLength As Integer
        If chbDXFCutLongProf.Checked AndAlso Not Integer.TryParse(sellaTiaObvebexMain.StringToNumber(txtDXFMaxLength.Text), lMaxLength) Then
            txtDXFMaxLength.Focus()
            Exit Sub
        End If
        DialogResult = System.Windows.Forms.DialogResult.OK
        ' Hiding keeps the form and its controls alive, so the caller can still read the
        ' properties after the dialog returns.
        Me.Hide()
    End Sub

    Private Sub btnDXFCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnDXFCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub chbDXFCutLongProf_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chbDXFCutLongProf.CheckedChanged
        lblDXFMaxLength.Enabled = chbDXFCutLongProf.Checked
        ' The length input is editable only while splitting is checked.
        txtDXFMaxLength.Enabled = chbDXFCutLongProf.Checked
    End Sub

    Public ReadOnly Property DXFFormatFileName As String
        Get
            ' This relies on the combo box and the file list sharing the same order, as kept by
            ' FillComboItems.
            If Me.m_ListOfLPFormatFileNames Is Nothing OrElse Me.cbDXFPattern.SelectedIndex < 0 Then
                ' No template listed: an empty name makes the long profile use its own sewer format.
                Return String.Empty
            End If
            Return Me.m_ListOfLPFormatFileNames.Item(Me.cbDXFPattern.SelectedIndex)
        End Get
    End Property

    Public ReadOnly Property CutLongSectionIntoParts As Boolean
        Get
            Return Me.chbDXFCutLongProf.Checked
        End Get
    End Property
    Public ReadOnly Property MaxLengthOfLongSectionPart As Integer
        Get
            If Me.chbDXFCutLongProf.Checked = True Then
                Return Integer.Parse(sellaTiaObvebexMain.StringToNumber(txtDXFMaxLength.Text))
            Else
                ' -1 tells the caller not to split the profile. In this case the text box is not
                ' read at all.
                Return -1
            End If
        End Get
    End Property
    Public ReadOnly Property GetTerrainBreaks As Boolean
        Get
            Return Me.chbDXFTerrainBreaks.Checked
        End Get
    End Property
    ''' <summary>
    ''' Rebuilds the template list. The application-data file is added first, so when it is a valid
    ''' template it gets index 0 and becomes the default choice.
    ''' </summary>
    Private Sub FillComboItems()
        Dim lListOfFiles As New List(Of String)
        'first add to the list the local file in the user's application data folder
        lListOfFiles.Add(IO.Path.Combine(sellaTiaObvebexMain.sellaTiaService.GetDirectoryName_SpecialFolderApplicationData, "sellaTiaLongProfileKanal.xml"))
        'then try to find other formats in folder MyDocuments\sellaTia\
        Dim lMyDocuments As String = IO.Path.Combine(sellaTiaObvebexMain.sellaTiaService.GetDirectoryName_SpecialFolderMyDocuments, "LongProf")
        If My.Computer.FileSystem.DirectoryExists(lMyDocuments) Then
            Dim lFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(lMyDocuments)
            If lFiles IsNot Nothing Then
                'ok, at least one file was found
                If lFiles.Count > 0 Then
                    For Each lFileName As String In lFiles
                        'add the long profile format files to the list
                        lListOfFiles.Add(lFileName)
                    Next
                End If
            End If
        End If
        Dim lXMLFile As XmlDocument
        Dim lElemRoot, lElemFormat As XmlNode
        'ok, files are in the list
        ' try to open as many XML files as possible to get the information about the formats.
        m_ListOfLPFormatFileNames = Nothing
        cbDXFPattern.Items.Clear()
        For Each lLPFileName As String In lListOfFiles
            If IO.File.Exists(lLPFileName) = True Then
                'OK, the file exists
                lXMLFile = New XmlDocument
                Try
                    lXMLFile.Load(lLPFileName)
                Catch ex As XmlException
                    Continue For
                End Try
                'load the file
                lElemRoot = lXMLFile.DocumentElement()
                'select and load the root element
                'now check if lElemRoot is the root element "sellaTiaLongProfile"
                If lElemRoot IsNot Nothing Then
                    ' A file is offered only when its root is sellaTiaLongProfile, its type is
                    ' sewer_gravity or sewer_delivery (any letter case), and it has a format
                    ' element.
                    If lElemRoot.Name.Equals("sellaTiaLongProfile") = True Then
                        'ok, the root is sellaTiaLongProfile


                        Dim lProfType As String = sellaTiaObvebexSXML.GetElementAttributeValue(lElemRoot, "type")
                        'get the type parameter from root element
                        'Now, we need to get only the brararex format files
                        If lProfType.ToLower.Equals("sewer_gravity") = True OrElse lProfType.ToLower.Equals("sewer_delivery") = True Then
                            'ok, now select the subelement format
                            lElemFormat = lElemRoot.SelectSingleNode("format")
                            If lElemFormat IsNot Nothing Then
                                Dim lFileFormatName As String = sellaTiaObvebexSXML.GetElementAttributeValue(lElemFormat, "name")
                                ' The list stays Nothing until the first file is accepted as a
                                ' sewer template.
                                If m_ListOfLPFormatFileNames Is Nothing Then
                                    m_ListOfLPFormatFileNames = New List(Of String)
                                End If
                                'ok, add the profile type info to the list
                                m_ListOfLPFormatFileNames.Add(lLPFileName)

                                'and add the language-dependent name of the format into the combo box
                                cbDXFPattern.Items.Add(lFileFormatName)
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' Selecting the first entry gives DXFFormatFileName a valid index without any user action.
        If cbDXFPattern.Items.Count > 0 Then
            cbDXFPattern.SelectedIndex = 0
        End If
    End Sub
End Class
