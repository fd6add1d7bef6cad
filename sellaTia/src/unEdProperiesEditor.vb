' Shows one selected feature of one table in a WinForms PropertyGrid and writes the user's edits
' back. The selection is shared module state: a table name and a feature index, where "" and -1
' mean nothing is selected. InitialisePropertyGrid must run first to bind the grid and its caption
' label. FillPropertyGrid then builds a property bag from the table's columns and the feature
' object. A grid edit raises PropertyValueChanged, which finds the edited item and passes it to
' ChangeValueOfProperty, which updates the feature or its DataRow, records history, notifies
' plugins and redraws; ClearPropertyGrid ends the edit and resets the state.
Imports System.ComponentModel
Imports sellaTia.TypeLib

Module unEdProperiesEditor

    ' in unEd4 hier alle properties regelen
    Private lblProp As Windows.Forms.Label

    ''' <summary>
    ''' Declared WithEvents so the Handles clause below follows whichever grid
    ''' InitialisePropertyGrid assigns.
    ''' </summary>
    Private WithEvents propGrid As Windows.Forms.PropertyGrid
    ''' <summary>
    ''' Rebuilt from scratch on every FillPropertyGrid call and set to Nothing by ClearPropertyGrid.
    ''' </summary>
    Private pb As unEdPropertyBag

    ''' <summary>
    ''' Key into objTables; the empty string means no table is selected, and FillPropertyGrid builds
    ''' nothing in that case.
    ''' </summary>
    Private _mTableName As String = ""
    Private _mFeatureIndex As Integer = -1

    ''' <summary>
    ''' Setting this only stores the value; the grid changes only when FillPropertyGrid is called
    ''' afterwards.
    ''' </summary>
    Public Property TableName() As String
        Get
            Return _mTableName
        End Get
        Set(ByVal value As String)
            _mTableName = value
        End Set
    End Property

    ''' <summary>
    ''' Used both as an index into the table's Features and as a row index into its DataTable, so
    ''' both lists must keep the same order.
    ''' </summary>
    Public Property FeatureIndex() As Integer
        Get
            Return _mFeatureIndex
        End Get
        Set(ByVal value As Integer)
            _mFeatureIndex = value
        End Set
    End Property


    ''' <summary>
    ''' Finds the edited unEdPropertyItem by the runtime type name of the changed item's descriptor.
    ''' </summary>
    Private Sub propGrid_PropertyValueChanged(ByVal s As Object, ByVal e As Windows.Forms.PropertyValueChangedEventArgs) Handles propGrid.PropertyValueChanged
        Try
            Select Case e.ChangedItem.PropertyDescriptor.GetType().Name
                ' No action is taken for this descriptor type.
                Case "MergePropertyDescriptor"

                ' A sub-property inside an expanded value was edited, so the owning item is taken
                ' from the parent grid item's descriptor.
                Case "ReflectPropertyDescriptor"
                    If (String.Equals(e.ChangedItem.Parent.PropertyDescriptor.GetType().Name, "unEdPropertyDescriptor")) Then
                        ChangeValueOfProperty(DirectCast(e.ChangedItem.Parent.PropertyDescriptor, unEdPropertyDescriptor).Item)
                    End If
                Case "unEdPropertyDescriptor"
                    ChangeValueOfProperty(DirectCast(e.ChangedItem.PropertyDescriptor, unEdPropertyDescriptor).Item)
            End Select
        Catch ex As Exception
            GlobalWriteError("unEdProperiesEditor:propGrid_PropertyValueChanged", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Must be called before any other member here, because they all use propGrid and lblProp.
    ''' </summary>
    Public Sub InitialisePropertyGrid(ByRef pg As Windows.Forms.PropertyGrid, ByRef lbl As Windows.Forms.Label)
        propGrid = pg
        lblProp = lbl
    End Sub

    Public Sub ClearPropertyGrid()

        ' Runs before the fields are reset, so the MDI form receives the table and feature that
        ' were being edited.
        CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicSetJustEditedObject(_mTableName, _mFeatureIndex, False)

        _mTableName = ""
        _mFeatureIndex = -1
        pb = Nothing
        propGrid.SelectedObject = Nothing
        lblProp.Text = UpdateLanguageOfItem("unEdFrmProperties.Text")

    End Sub

    ''' <summary>
    ''' Builds one property item per column of the selected table. The branches for SHAPE, STYLE and
    ''' the connection columns read values from the feature object, and the others read from the
    ''' feature's DataRow. Finally it shows the bag in categorized view.
    ''' </summary>
    Public Sub FillPropertyGrid()
        Try
            ' With no selection the loop is skipped, but the grid is still given whatever pb
            ' currently holds.
            If _mTableName.Length > 0 Then
                If _mFeatureIndex > -1 Then
                    Dim OA As clsFeature = objTables(_mTableName).Features(_mFeatureIndex)
                    ' Refreshes the feature's connected-features list by its connectivity rules
                    ' before any of its values are read.
                    OA.UpdateListOfConnectedFeatures_ByConnectivityRules(True, True)

                    pb = New unEdPropertyBag
                    lblProp.Text = _mTableName

                    Dim pgi As unEdPropertyItem
                    Dim Cols() As String = objTables(_mTableName).ColumnNames
                    Dim Value As Object
                    Dim row As Data.DataRow = Nothing
                    ' When the table has no DataTable, row stays Nothing, and only geometry,
                    ' style, connection and UNEDID items can be built.
                    If objTables(_mTableName).DataTable IsNot Nothing Then
                        row = objTables(_mTableName).DataTable.Rows(_mFeatureIndex)
                    End If

                    Dim Index As Integer
                    Dim strCategory As String = String.Empty
                    Dim strDescription As String = String.Empty


                    ' Each column gets its category and caption first, and then the branches below
                    ' decide whether it becomes an item and which editor it uses.
                    For t As Integer = 0 To Cols.Length - 1
                        If unEdDeclare.unEdSystemColumns.Contains(Cols(t)) Then
                            strCategory = UpdateLanguageOfItem("unEdFrmProperties.system_attributes")
                        Else
                            strCategory = UpdateLanguageOfItem("unEdFrmProperties.table_attributes")
                        End If

                        If objTables(_mTableName).DataTable IsNot Nothing Then
                            strDescription = objTables(_mTableName).DataTable.Columns(Cols(t)).Caption
                        Else
                            strDescription = String.Empty
                        End If

                        ' Reset for each column, so a column that matches no branch adds nothing
                        ' to the bag.
                        pgi = Nothing
                        If String.Equals(Cols(t), "SHAPE") Then
                            If strDescription.Length < 1 Then
                                strDescription = UpdateLanguageOfItem("unEdFrmProperties.object_geometry")
                            End If
                            pgi = New unEdPropertyItem(Cols(t), strDescription, "[" + Cols(t) + "]:" + strDescription, strCategory, objTables(_mTableName).Features(_mFeatureIndex).GraphicObject, False)
                            pgi.TableName = _mTableName
                            pgi.FeatureIndex = _mFeatureIndex
                            pgi.CustomEditor = New unEdGraphicObjectTypeEditor
                            pgi.CustomTypeConverter = New unEdBrowsableTypeConverter

                        ElseIf String.Equals(Cols(t), "STYLE") Then
                            ' Style is offered only for tables that are not system feature tables.
                            If Not unEdFeatures.IsSystemFeatureTable(_mTableName) Then
                                If strDescription.Length < 1 Then
                                    strDescription = UpdateLanguageOfItem("unEdFrmProperties.style_definition")
                                End If
                                pgi = New unEdPropertyItem(Cols(t), strDescription, "[" + Cols(t) + "]:" + strDescription, strCategory, objTables(_mTableName).Features(_mFeatureIndex).Style, False)
                                pgi.TableName = _mTableName
                                pgi.FeatureIndex = _mFeatureIndex
                                pgi.CustomEditor = New unEdGraphicObjectStyleTypeEditor
                                pgi.CustomTypeConverter = New unEdBrowsableTypeConverter
                            End If
                        ElseIf String.Equals(Cols(t), "FROM_FEATURE") OrElse String.Equals(Cols(t), "FROM_FEATURE_ID") OrElse String.Equals(Cols(t), "FROM_FEATURE_ADDRESS") Then
                            If String.Equals(Cols(t), "FROM_FEATURE") Then
                                If unEdFeatures.IsSystemFeatureTable(_mTableName) Then
                                    pgi = New unEdPropertyItem(Cols(t), UpdateLanguageOfItem("unEdFrmProperties.from_connection"), "[FROM_FEATURE & FROM_FEATURE_ID]:" + UpdateLanguageOfItem("unEdFrmProperties.from_feature"), strCategory, objTables(_mTableName).Features(_mFeatureIndex).FromConnection, False)
                                    pgi.TableName = _mTableName
                                    pgi.FeatureIndex = _mFeatureIndex
                                    pgi.CustomEditor = New unEdFromConnectionTypeEditor
                                    pgi.CustomTypeConverter = New unEdBrowsableTypeConverter
                                End If
                            End If
                        ElseIf String.Equals(Cols(t), "TO_FEATURE") OrElse String.Equals(Cols(t), "TO_FEATURE_ID") OrElse String.Equals(Cols(t), "TO_FEATURE_ADDRESS") Then
                            If String.Equals(Cols(t), "TO_FEATURE") Then
                                If unEdFeatures.IsSystemFeatureTable(_mTableName) Then
                                    pgi = New unEdPropertyItem(Cols(t), UpdateLanguageOfItem("unEdFrmProperties.to_connection"), "[TO_FEATURE & TO_FEATURE_ID]:" + UpdateLanguageOfItem("unEdFrmProperties.to_feature"), strCategory, objTables(_mTableName).Features(_mFeatureIndex).ToConnection, False)
                                    pgi.TableName = _mTableName
                                    pgi.FeatureIndex = _mFeatureIndex
                                    pgi.CustomEditor = New unEdToConnectionTypeEditor
                                    pgi.CustomTypeConverter = New unEdBrowsableTypeConverter
                                End If
                            End If
                        ElseIf unEdDeclare.unEdSystemColumns.Contains(Cols(t)) Then 'it is a system column
                            If objTables(_mTableName).DataTable IsNot Nothing Then

                                Dim IsAutoIncrement As Boolean = objTables(_mTableName).DataTable.Columns(Cols(t)).AutoIncrement
                                ' Reads by position t, so the order of ColumnNames must match the
                                ' DataTable's column order.
                                Value = row.Item(t)

                                Select Case Cols(t)
                                    ' These three columns become read-only when their column is
                                    ' AutoIncrement; system columns named in neither Case list get
                                    ' no item.
                                    Case "OBJECTID", "UNEDID", "DATUM"
                                        pgi = New unEdPropertyItem(Cols(t), strDescription, "[" + Cols(t) + "]:" + strDescription, strCategory, Value, IsAutoIncrement)
                                        ' A DBNull value carries no usable type, so the column's
                                        ' own converter is attached to let the grid convert edited
                                        ' text.
                                        If TypeOf Value Is DBNull Then
                                            pgi.CustomTypeConverter = TypeDescriptor.GetConverter(objTables(_mTableName).DataTable.Columns(Cols(t)).DataType)
                                        End If

                                    Case "SUB_TYPE"
                                        If objTables(_mTableName).DataTable IsNot Nothing Then

                                            ' A result of -1 means the column has no data
                                            ' relation, and then no item is added.
                                            Index = unEdDataRelation.GetDataRelationIndex(_mTableName, Cols(t))

                                            If Index > -1 Then
                                                If TypeOf Value Is DBNull Then
                                                    Value = String.Empty
                                                Else
                                                    ' The stored integer key is turned into the related
                                                    ' table's display text; a key with no match shows as
                                                    ' an empty string.
                                                    Value = unEdDataRelation.GetDataRelationValue(Index, CInt(Value))
                                                    If Value Is Nothing Then Value = String.Empty
                                                End If
                                                pgi = New unEdPropertyItem(Cols(t), strDescription, "[" + Cols(t) + "]:" + strDescription, strCategory, Value, IsAutoIncrement)
                                                ' Binds the lookup editor to the related table,
                                                ' which shows show_column and stores rel_column.
                                                pgi.Datasource = objTables(objDataRelations(Index).rel_table).DataTable
                                                pgi.DisplayMember = objDataRelations(Index).show_column
                                                pgi.ValueMember = objDataRelations(Index).rel_column
                                                pgi.CustomEditor = New unEdDataTableTypeEditor
                                                ' SelectedValue keeps the raw key and DefaultValue
                                                ' keeps the display text; ChangeValueOfProperty
                                                ' writes back SelectedValue for these items.
                                                If TypeOf row(t) Is DBNull Then pgi.SelectedValue = Nothing Else pgi.SelectedValue = CInt(row(t))
                                                pgi.DefaultValue = Value
                                            End If
                                        End If
                                End Select
                            Else
                                ' Without a DataTable, UNEDID is taken from the feature's
                                ' sellaTiaID; no other system column is shown then.
                                If String.Equals(Cols(t), "UNEDID") Then
                                    pgi = New unEdPropertyItem("UNEDID", UpdateLanguageOfItem("unEdFrmProperties.unedid"), "[UNEDID]:" + UpdateLanguageOfItem("unEdFrmProperties.unedid"), strCategory, objTables(_mTableName).Features(_mFeatureIndex).sellaTiaID, False)
                                End If
                            End If
                        ElseIf objTables(_mTableName).DataTable IsNot Nothing AndAlso Not String.Equals(objTables(_mTableName).DataTable.Columns(Cols(t)).DataType.FullName, "System.Byte[]") Then
                            Dim IsAutoIncrement As Boolean = objTables(_mTableName).DataTable.Columns(Cols(t)).AutoIncrement
                            Value = row.Item(t)

                            Index = unEdDataRelation.GetDataRelationIndex(_mTableName, Cols(t)) 'check if there is a data relation with this column.
                            If Index > -1 Then
                                If TypeOf Value Is DBNull Then
                                    Value = String.Empty
                                Else
                                    ' Here the key is passed uncast, unlike SUB_TYPE, so string
                                    ' keys also work.
                                    Value = unEdDataRelation.GetDataRelationValue(Index, Value)
                                    If Value Is Nothing Then Value = String.Empty
                                End If
                                pgi = New unEdPropertyItem(Cols(t), strDescription, "[" + Cols(t) + "]:" + strDescription, strCategory, Value, IsAutoIncrement)
                                pgi.Datasource = objTables(objDataRelations(Index).rel_table).DataTable
                                pgi.DisplayMember = objDataRelations(Index).show_column
                                pgi.ValueMember = objDataRelations(Index).rel_column
                                pgi.CustomEditor = New unEdDataTableTypeEditor

                                ' The key keeps its type: strings stay strings, and any other
                                ' value goes through CInt.
                                If row.Item(t) Is DBNull.Value Then
                                    pgi.SelectedValue = Nothing
                                ElseIf TypeOf row.Item(t) Is String Then
                                    pgi.SelectedValue = CStr(row.Item(t))
                                Else
                                    pgi.SelectedValue = CInt(row.Item(t))
                                End If

                                pgi.DefaultValue = Value

                            Else
                                ' Rounds to the column's "decimals" extended property. For
                                ' example, 0.1F widened to Double is 0.100000001490116; with
                                ' decimals = 2 it rounds to 0.1 and goes back to Single as 0.1F.
                                If objTables(_mTableName).DataTable.Columns(Cols(t)).DataType Is GetType(Single) Then 'fix rounding problem
                                    If Not TypeOf Value Is DBNull Then
                                        Value = CSng(Math.Round(CDbl(Value), objTables(_mTableName).DataTable.Columns(Cols(t)).ExtendedProperties.Item("decimals")))
                                    End If
                                ElseIf objTables(_mTableName).DataTable.Columns(Cols(t)).DataType Is GetType(Double) Then
                                    If Not TypeOf Value Is DBNull Then
                                        Value = Math.Round(CDbl(Value), objTables(_mTableName).DataTable.Columns(Cols(t)).ExtendedProperties.Item("decimals"))
                                    End If
                                End If

                                pgi = New unEdPropertyItem(Cols(t), strDescription, "[" + Cols(t) + "]:" + strDescription, strCategory, Value, IsAutoIncrement)
                                If TypeOf Value Is DBNull Then
                                    pgi.CustomTypeConverter = TypeDescriptor.GetConverter(objTables(_mTableName).DataTable.Columns(Cols(t)).DataType)
                                End If
                            End If
                        End If

                        If pgi IsNot Nothing Then
                            ' System columns sort by their index in unEdSystemColumns; other
                            ' columns come after them, for example with 5 system columns a column
                            ' at t = 3 gets position 5 + 3 + 1 = 9.
                            Dim pgiIndex = unEdDeclare.unEdSystemColumns.ToList.IndexOf(Cols(t))
                            If pgiIndex > -1 Then
                                pgi.Position = pgiIndex
                            Else
                                pgi.Position = unEdDeclare.unEdSystemColumns.Length + t + 1
                            End If
                            pb.Properties.Add(pgi)
                        End If
                    Next
                End If
            End If
            ' Setting SelectedObject is what makes the grid read the bag's items.
            propGrid.PropertySort = PropertySort.Categorized
            propGrid.SelectedObject = pb
        Catch ex As Exception
            GlobalWriteError("unEdProperiesEditor:FillPropertyGrid", ex, "", "unEd")
        End Try
    End Sub


    ''' <summary>
    ''' Writes one edited item back. Known system columns go to properties of the feature object,
    ''' and any other column goes to the DataRow with a history record. Then every plugin is told
    ''' about the change and the main form redraws.
    ''' </summary>
    Private Sub ChangeValueOfProperty(pi As unEdPropertyItem)

        Try

            Dim value As Object = Nothing

            ' Items with no editor, or with an editor but no ValueMember, hold the edited value in
            ' DefaultValue; lookup items hold the stored key in SelectedValue.
            If pi.CustomEditor Is Nothing Then
                value = pi.DefaultValue
            ElseIf pi.ValueMember Is Nothing Then
                value = pi.DefaultValue
            Else
                value = pi.SelectedValue
            End If

            Dim SysCol As Boolean = False

            For t As Integer = 0 To unEdDeclare.unEdSystemColumns.Length - 1
                If String.Equals(pi.Name, unEdDeclare.unEdSystemColumns(t)) Then
                    ' DATUM is a system column but is deliberately left unflagged, so its edits go
                    ' to the DataRow and are recorded in history.
                    If String.Equals(pi.Name, "DATUM") Then Exit For
                    SysCol = True
                    Exit For
                End If
            Next

            ' Only these four system names change the feature; any other flagged system column
            ' changes nothing here, but plugins and the redraw still run.
            If SysCol Then
                Select Case pi.Name
                    Case "UNEDID" : objTables(_mTableName).Features(_mFeatureIndex).sellaTiaID = CType(value, String)
                    Case "ENABLED" : objTables(_mTableName).Features(_mFeatureIndex).Enabled = CBool(value)
                    Case "SELECTED" : objTables(_mTableName).Features(_mFeatureIndex).Selected = CBool(value)
                    Case "SUB_TYPE" : objTables(_mTableName).Features(_mFeatureIndex).SubType = CInt(value)
                End Select
            Else ' if not than it is a table value

                Dim tbl As Data.DataTable
                Dim row As Data.DataRow
                tbl = objTables(_mTableName).DataTable
                row = tbl.Rows(_mFeatureIndex)
                ' The old value is kept for the history record.
                Dim before As Object = row(pi.Name)

                ' A Nothing value, such as a cleared lookup, is stored as DBNull.
                If value IsNot Nothing Then
                    row(pi.Name) = value
                Else
                    row(pi.Name) = DBNull.Value
                End If
                ' Compares the stored value read back from the row after the assignment, so
                ' history is written only when the stored value really changed.
                If Not Equals(before, row(pi.Name)) Then unEdHistory.AddHistoryRecord(_mTableName, objTables(_mTableName).Features(_mFeatureIndex).sellaTiaID, pi.Name, before, row(pi.Name))

            End If


            'alle plugins een update table call geven
            For Each ip In unEdDeclare.ListOfPlugins.AsEnumerable
                ' Runs for every edit, including system columns, and passes the table name and the
                ' feature's sellaTiaID.
                ip.RunFunction("UpdateData_FromPropertyGrid", _mTableName, objTables(_mTableName).Features(_mFeatureIndex).sellaTiaID)
            Next


            ' The whole MDI view is redrawn so the map shows the new values, geometry and style.
            CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)

        Catch ex As Exception
            GlobalWriteError("unEdProperiesEditor:ChangeValueOfProperty", ex, "", "unEd")
        End Try

    End Sub

End Module
