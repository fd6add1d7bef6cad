''' <summary>
''' Dialog that changes one column of a table held in objTables: its name, caption, maximum length,
''' decimals, data type and default value. The caller sets TableName and FieldName, then calls
''' PrepareDialogForDisplaying, which fills paired Orig and Adj controls from the column; the Orig
''' controls keep the starting values and only the Adj controls are meant to be edited.
''' cmdApply_Click compares each pair and changes the live column in place, or, when the data type
''' differs, builds a replacement column, copies the row values into it and renames the old column,
''' whose new name OldFieldName then exposes. Apply hides the form with DialogResult OK; Cancel
''' closes it with Cancel.
''' </summary>
Friend Class unEdFrmColumnStructure
    ''' <summary>
    ''' Designer setup runs first, then the help provider field and this form are handed to unEdMain
    ''' for help settings.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call unEdMain.SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    ''' <summary>
    ''' Key into objTables for the table being edited; while empty, both PrepareDialogForDisplaying
    ''' and Apply do nothing.
    ''' </summary>
    Private strTableTable As String = String.Empty
    Public Property TableName() As String
        Get
            Return strTableTable
        End Get
        Set(ByVal value As String)
            strTableTable = value
        End Set
    End Property
    ''' <summary>
    ''' Current name of the column to edit; if the table has no such column, the first use of the
    ''' looked-up column throws and the error is logged.
    ''' </summary>
    Private strFieldName As String = String.Empty
    Public Property FieldName() As String
        Get
            Return strFieldName
        End Get
        Set(ByVal value As String)
            strFieldName = value
        End Set
    End Property
    ''' <summary>
    ''' Written only when Apply replaces a column because its type changed, and then holds the name
    ''' the old column was renamed to; otherwise it keeps its earlier value, empty on a fresh form.
    ''' </summary>
    Private strOldFieldName As String = String.Empty
    Public ReadOnly Property OldFieldName() As String
        Get
            Return strOldFieldName
        End Get
    End Property

    Private hlp As HelpProvider

    Private Sub unEdFrmColumnStructure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Update language
        Call unEdLanguage.UpdateLanguageOfForm(Me, True)
    End Sub
    ''' <summary>
    ''' Both names must be set or nothing is changed; any exception is logged by GlobalWriteError,
    ''' and in every case the dialog still ends with DialogResult OK.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            If strTableTable.Length > 0 AndAlso strFieldName.Length > 0 Then
                Dim objTable As DataTable = objTables.Item(strTableTable).DataTable
                Dim objColumn As DataColumn = objTable.Columns.Item(strFieldName)

                ' The Orig combo still shows the type loaded by PrepareDialogForDisplaying, so a
                ' difference means a new type was picked; a DataColumn that already holds data
                ' cannot change its DataType, hence the replacement column.
                If Not Equals(cmbOrigDataType.SelectedItem, cmbAdjDataType.SelectedItem) Then

                    Dim objNewColumn As New DataColumn()
                    objNewColumn.ColumnName = Me.txtAdjName.Text
                    objNewColumn.Caption = Me.txtAdjCaption.Text
                    ' The combo holds full names such as System.Int32, which Type.GetType resolves
                    ' for these core types.
                    objNewColumn.DataType = System.Type.GetType(Me.cmbAdjDataType.SelectedItem.ToString)
                    objNewColumn.MaxLength = Convert.ToInt32(Me.txtAdjMaxLength.Text)
                    ' Only floating types keep a decimals extended property; an empty box gives 3,
                    ' any other type has it cleared.
                    If String.Equals(objNewColumn.DataType.FullName, "System.Double") OrElse _
                       String.Equals(objNewColumn.DataType.FullName, "System.Single") Then
                        If Me.txtAdjDecimals.Text.Length > 0 Then
                            objNewColumn.ExtendedProperties.Item("decimals") = Convert.ToInt32(txtAdjDecimals.Text)
                        Else
                            objNewColumn.ExtendedProperties.Item("decimals") = 3
                        End If
                    Else
                        objNewColumn.ExtendedProperties.Item("decimals") = Nothing
                    End If

                    ' The old column is renamed to its name, the localized old text and a 14-digit
                    ' year-to-second stamp; renaming before the check below lets a kept name such
                    ' as Price pass to the new column without a clash.
                    strOldFieldName = objColumn.ColumnName & unEdLanguage.UpdateLanguageOfItem("unEdFrmColumnStructure.old") & Now.ToString("yyyyMMddHHmmss")
                    objColumn.ColumnName = strOldFieldName
                    ' If the chosen name still belongs to another column, a localized new text and
                    ' the stamp are appended and written back to the box.
                    If objTable.Columns.Contains(objNewColumn.ColumnName) Then
                        txtAdjName.Text = objNewColumn.ColumnName & unEdLanguage.UpdateLanguageOfItem("unEdFrmColumnStructure.new") & Now.ToString("yyyyMMddHHmmss")
                        objNewColumn.ColumnName = txtAdjName.Text
                    End If
                    objColumn.Caption = objColumn.ColumnName

                    ' Add appends at the end, then the two SetOrdinal calls swap places: with
                    ' columns A, B, C editing B, the order goes A, B, C, N, then A, N, B, C, then
                    ' A, N, C, B.
                    objTable.Columns.Add(objNewColumn)
                    Call objNewColumn.SetOrdinal(objColumn.Ordinal)
                    Call objColumn.SetOrdinal(objTable.Columns.Count - 1)

                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                    ' DBNull cells are never copied. Text goes into a numeric column only if
                    ' IsNumeric accepts it. All other values are assigned as they are, and a
                    ' value that fails to convert leaves its cell empty.
                    For i = 0 To objTable.Rows.Count - 1
                        ' Starts False, so DBNull cells and empty strings are never copied.
                        Dim bolIsOK As Boolean = False
                        If Not String.Equals(objTable.Rows(i).Item(objColumn.ColumnName).GetType().FullName, "System.DBNull") Then
                            If String.Equals(objColumn.DataType.FullName, "System.String") Then
                                ' Je velká šance, že v objColumn jsou řetězce, ale v objNewColumn je třeba číslo, je třeba prohledat text a dát pokud možno jen podnožinu
                                If objTable.Rows(i).Item(objColumn.ColumnName).ToString.Length > 0 Then
                                    ' For a String source into a numeric target, "12" is copied
                                    ' and "abc" is skipped; a String into DateTime or Boolean is
                                    ' always attempted and relies on the catch below.
                                    If String.Equals(objNewColumn.DataType.FullName, "System.Double") OrElse _
                                       String.Equals(objNewColumn.DataType.FullName, "System.Single") OrElse _
                                       String.Equals(objNewColumn.DataType.FullName, "System.Integer") OrElse _
                                       String.Equals(objNewColumn.DataType.FullName, "System.Int64") OrElse _
                                       String.Equals(objNewColumn.DataType.FullName, "System.Int32") OrElse _
                                       String.Equals(objNewColumn.DataType.FullName, "System.Int16") OrElse _
                                       String.Equals(objNewColumn.DataType.FullName, "System.Byte") Then
                                        If IsNumeric(objTable.Rows(i).Item(objColumn.ColumnName)) Then bolIsOK = True
                                    Else
                                        bolIsOK = True
                                    End If
                                End If
                            Else
                                ' Non-string sources are always tried; a failed conversion is
                                ' caught for that cell only.
                                bolIsOK = True
                            End If
                        End If
                        If bolIsOK Then
                            ' Zkuste kopírovat hodnotu
                            Try
                                objTable.Rows(i).Item(objNewColumn.ColumnName) = objTable.Rows(i).Item(objColumn.ColumnName)
                            Catch
                                ' The cell stays empty.
                            End Try
                        End If
                    Next
                    Call objNewColumn.Dispose()
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                    ' From here the default-value step works on the replacement column.
                    objColumn = objNewColumn
                Else

                    ' Pouze zkopíruje nové nastavení sloupce do původních hodnot
                    If Not String.Equals(txtOrigName.Text, txtAdjName.Text) AndAlso txtAdjName.Text.Length > 0 Then objColumn.ColumnName = txtAdjName.Text
                    ' As with the name above, a property changes only when its Adj box differs
                    ' from the Orig box and is not empty, so clearing a box keeps the old value.
                    If Not String.Equals(txtOrigCaption.Text, txtAdjCaption.Text) AndAlso txtAdjCaption.Text.Length > 0 Then objColumn.Caption = txtAdjCaption.Text
                    ' A non-numeric entry throws in Convert.ToInt32, so the rest of Apply is
                    ' skipped through the catch after the name and caption were already set.
                    If Not String.Equals(txtOrigMaxLength.Text, txtAdjMaxLength.Text) AndAlso txtAdjMaxLength.Text.Length > 0 Then objColumn.MaxLength = Convert.ToInt32(txtAdjMaxLength.Text)
                    ' Decimals are kept only on Double and Single columns; for any other type the
                    ' property is cleared.
                    If String.Equals(objColumn.DataType.FullName, "System.Double") OrElse _
                       String.Equals(objColumn.DataType.FullName, "System.Single") Then
                        If Not String.Equals(txtOrigDecimals.Text, txtAdjDecimals.Text) AndAlso txtAdjDecimals.Text.Length > 0 Then
                            objColumn.ExtendedProperties.Item("decimals") = Convert.ToInt32(txtAdjDecimals.Text)
                        End If
                    Else
                        objColumn.ExtendedProperties.Item("decimals") = Nothing
                    End If

                End If
                ' Nastaví nové výchozí hodnoty pro sloupec
                If Not String.Equals(txtOrigDefaultValue.Text, txtAdjDefaultValue.Text) Then
                    ' Runs only when the default text changed; parsing follows the column's
                    ' current type, and a failed parse leaves DefaultValue as it was, with no
                    ' message. A String column takes the text as typed, even empty.
                    If String.Equals(objColumn.DataType.FullName, "System.String") Then
                        objColumn.DefaultValue = txtAdjDefaultValue.Text
                    ElseIf String.Equals(objColumn.DataType.FullName, "System.Double") Then
                        Dim dblTemp As Double = 0.00#
                        ' Floating values pass through unEdMain.StringToNumber before TryParse;
                        ' the integer types below parse the raw text, so "1,5" in an Int32 column
                        ' fails and is ignored.
                        If Double.TryParse(unEdMain.StringToNumber(txtAdjDefaultValue.Text), dblTemp) Then objColumn.DefaultValue = dblTemp
                    ElseIf String.Equals(objColumn.DataType.FullName, "System.Single") Then
                        Dim sngTemp As Single = 0
                        If Single.TryParse(unEdMain.StringToNumber(txtAdjDefaultValue.Text), sngTemp) Then objColumn.DefaultValue = sngTemp
                    ElseIf String.Equals(objColumn.DataType.FullName, "System.Int64") Then
                        Dim lngTemp As Long = 0
                        If Long.TryParse(txtAdjDefaultValue.Text, lngTemp) Then objColumn.DefaultValue = lngTemp
                    ElseIf String.Equals(objColumn.DataType.FullName, "System.Int32") Then
                        Dim intTemp As Integer = 0
                        If Integer.TryParse(txtAdjDefaultValue.Text, intTemp) Then objColumn.DefaultValue = intTemp
                    ElseIf String.Equals(objColumn.DataType.FullName, "System.Int16") Then
                        Dim shrtTemp As Short = 0
                        If Short.TryParse(txtAdjDefaultValue.Text, shrtTemp) Then objColumn.DefaultValue = shrtTemp
                    ElseIf String.Equals(objColumn.DataType.FullName, "System.Byte") Then
                        Dim bytTemp As Byte = 0
                        ' Byte accepts only 0 to 255, so "300" is dropped.
                        If Byte.TryParse(txtAdjDefaultValue.Text, bytTemp) Then objColumn.DefaultValue = bytTemp
                    ElseIf String.Equals(objColumn.DataType.FullName, "System.Boolean") Then
                        Dim bolTemp As Boolean = False
                        ' Boolean.TryParse accepts True or False in any case, not 1 or 0.
                        If Boolean.TryParse(txtAdjDefaultValue.Text, bolTemp) Then objColumn.DefaultValue = bolTemp
                    Else
                        ' Types with no branch here, such as DateTime or Byte[], only get an
                        ' information message and keep their default.
                        System.Windows.Forms.MessageBox.Show(String.Format(unEdLanguage.UpdateLanguageOfItem("unEdFrmColumnStructure.function_not_supported"), objColumn.DataType.FullName), unEdLanguage.UpdateLanguageOfItem("unEdFrmColumnStructure.default_value_change"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If
        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdFrmColumnStructure:cmdApply_Click", ex, "", "unEd")
        End Try
        ' The form is only hidden, so the caller can still read OldFieldName and the properties
        ' afterwards.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Call Me.Hide()   ' Jen schová
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Only Apply touches the column, so cancelling leaves the table as it was.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Call Me.Close()
    End Sub
    Private Sub cmbAdjDataType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAdjDataType.SelectedIndexChanged
        ' Choosing a type resets the Adj boxes: System.String gives max length 10, System.Double
        ' gives -1 and 3 decimals, System.Int32 gives -1 and no decimals.
        If Not Equals(cmbAdjDataType.SelectedItem, "System.String") Then txtAdjMaxLength.Text = "-1" Else txtAdjMaxLength.Text = "10"
        If Equals(cmbAdjDataType.SelectedItem, "System.Single") OrElse _
           Equals(cmbAdjDataType.SelectedItem, "System.Double") Then
            Me.txtAdjDecimals.Text = 3
        Else
            Me.txtAdjDecimals.Text = String.Empty
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when both names are set and the controls were filled without error;
    ''' failures are logged and give False. Values are read through DataTable.Copy, so loading the
    ''' dialog leaves the live table untouched.
    ''' </summary>
    Public Function PrepareDialogForDisplaying() As Boolean
        PrepareDialogForDisplaying = False
        Try
            If strTableTable.Length > 0 AndAlso strFieldName.Length > 0 Then
                Dim objColumn As DataColumn = objTables.Item(strTableTable).DataTable.Copy.Columns.Item(strFieldName)
                Me.txtOrigName.Text = objColumn.ColumnName
                Me.txtAdjName.Text = objColumn.ColumnName
                Me.txtOrigCaption.Text = objColumn.Caption
                Me.txtAdjCaption.Text = objColumn.Caption
                ' Fixed list offered in both combos; only these types can be chosen as a new type.
                Dim strTypes() As String = {"System.String", "System.Int64", "System.Int32", "System.Int16", "System.Single", "System.Double", "System.Byte", "System.Byte[]", "System.DateTime", "System.Boolean"}
                Me.cmbOrigDataType.Items.Clear()
                Me.cmbAdjDataType.Items.Clear()
                For i = 0 To strTypes.Length - 1
                    Me.cmbOrigDataType.Items.Add(strTypes(i))
                    Me.cmbAdjDataType.Items.Add(strTypes(i))
                Next
                Me.cmbOrigDataType.SelectedItem = objColumn.DataType.FullName
                ' This assignment fires cmbAdjDataType_SelectedIndexChanged, which overwrites the
                ' Adj max length and decimals; the lines below restore the column's real values,
                ' so they must stay after it.
                Me.cmbAdjDataType.SelectedItem = objColumn.DataType.FullName
                Me.txtOrigMaxLength.Text = objColumn.MaxLength.ToString
                Me.txtAdjMaxLength.Text = objColumn.MaxLength.ToString
                ' A column without a decimals property yields Nothing, which leaves both boxes
                ' empty.
                Me.txtOrigDecimals.Text = objColumn.ExtendedProperties.Item("decimals")
                Me.txtAdjDecimals.Text = objColumn.ExtendedProperties.Item("decimals")
                ' A column with no default set holds DBNull, whose text is empty, so both boxes
                ' stay blank.
                If objColumn.DefaultValue IsNot Nothing Then
                    Me.txtOrigDefaultValue.Text = objColumn.DefaultValue.ToString
                    Me.txtAdjDefaultValue.Text = objColumn.DefaultValue.ToString
                Else
                    Me.txtOrigDefaultValue.Text = String.Empty
                    Me.txtAdjDefaultValue.Text = String.Empty
                End If
                PrepareDialogForDisplaying = True
            End If
        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdFrmColumnStructure:PrepareDialogForDisplaying", ex, "", "unEd")   ' Error
        End Try
    End Function
End Class
