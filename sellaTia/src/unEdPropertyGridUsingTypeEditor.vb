' Backs a Windows Forms property grid with properties defined at run time instead of by a class.
' Each unEdPropertyItem describes one row and also holds its current value, and unEdPropertyBag
' turns the items in its Properties list into unEdPropertyDescriptor objects. Those descriptors
' carry display, category, editor, converter and order attributes and are sorted by each item's
' Position. The drop-down editors fill a reused ListBox from an item's ListOfObject or DataTable
' and write the choice back into the item. The modal editors open forms for a feature in objTables
' and read the edited result back from that table.
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.InteropServices

Imports sellaTia.TypeLib


''' <summary>
''' Describes one grid row. DefaultValue also serves as the live value, because
''' unEdPropertyDescriptor reads and writes it directly.
''' </summary>
Friend Class unEdPropertyItem

    Private _mName As String
    Public Property Name() As String
        Get
            Return Me._mName
        End Get
        Set(ByVal Value As String)
            Me._mName = Value
        End Set
    End Property

    Private _mDisplayName As String
    Public Property DisplayName() As String
        Get
            Return Me._mDisplayName
        End Get
        Set(ByVal Value As String)
            Me._mDisplayName = Value
        End Set
    End Property

    Private _mDescription As String
    Public Property Description() As String
        Get
            Return Me._mDescription
        End Get
        Set(ByVal Value As String)
            Me._mDescription = Value
        End Set
    End Property

    Private _mCategory As String
    Public Property Category() As String
        Get
            Return Me._mCategory
        End Get
        Set(ByVal Value As String)
            Me._mCategory = Value
        End Set
    End Property

    ''' <summary>
    ''' Current value of the row: grid edits go through unEdPropertyDescriptor.SetValue and
    ''' overwrite it, so the value given to the constructor is not kept separately.
    ''' </summary>
    Private _mDefaultValue As Object
    Public Property DefaultValue() As Object
        Get
            Return Me._mDefaultValue
        End Get
        Set(ByVal Value As Object)
            Me._mDefaultValue = Value
        End Set
    End Property

    Private _mIsReadOnly As Boolean
    Public Property IsReadOnly() As Boolean
        Get
            Return Me._mIsReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Me._mIsReadOnly = Value
        End Set
    End Property


    ''' <summary>
    ''' Assembly-qualified type name that unEdPropertyDescriptor.PropertyType resolves with
    ''' Type.GetType; the constructor derives it from the default value's runtime type.
    ''' </summary>
    Private _mTypeName As String
    Public Property TypeName() As String
        Get
            Return Me._mTypeName
        End Get
        Set(ByVal Value As String)
            Me._mTypeName = Value
        End Set
    End Property

    ''' <summary>
    ''' Ordering key that GetProperties wraps in a PropertyOrderAttribute and sorts by. The
    ''' constructor sets it to 0, so rows not given a Position share the same key.
    ''' </summary>
    Private _mPosition As Integer
    Public Property Position() As Integer
        Get
            Return Me._mPosition
        End Get
        Set(ByVal Value As Integer)
            Me._mPosition = Value
        End Set
    End Property

    ''' <summary>
    ''' Key into objTables used by the modal editors. The style editor treats a zero-length name as
    ''' editing a free-standing style held in DefaultValue.
    ''' </summary>
    Public Property TableName As String = Nothing

    ''' <summary>
    ''' Index into the table's Features for the modal editors; assigning Nothing to an Integer gives
    ''' 0.
    ''' </summary>
    Public Property FeatureIndex As Integer = Nothing

    ''' <summary>
    ''' When not Nothing, GetProperties attaches unEdListTypeEditor, and that editor lists these
    ''' objects in its drop-down.
    ''' </summary>
    Public Property ListOfObject As List(Of Object) = Nothing

    ''' <summary>
    ''' When not Nothing, GetProperties attaches unEdDataTableTypeEditor. That editor assigns this
    ''' to a DataTable variable, so any other object makes EditValue fail and the error is logged.
    ''' </summary>
    Private _mDatasource As Object = Nothing
    Public Property Datasource As Object
        Get
            Return Me._mDatasource
        End Get
        Set(ByVal Value As Object)
            Me._mDatasource = Value
        End Set
    End Property

    Private _mDisplayMember As String = Nothing
    ''' <summary>
    ''' Column name read from the chosen row to produce SelectedValue in the DataTable editor.
    ''' </summary>
    Public Property ValueMember() As String
        Get
            Return Me._mValueMember
        End Get
        Set(ByVal Value As String)
            Me._mValueMember = Value
        End Set
    End Property
    Private _mValueMember As String = Nothing
    ''' <summary>
    ''' Column shown in the DataTable drop-down, and the column an incoming string value is matched
    ''' against.
    ''' </summary>
    Public Property DisplayMember() As String
        Get
            Return Me._mDisplayMember
        End Get
        Set(ByVal Value As String)
            Me._mDisplayMember = Value
        End Set
    End Property
    ''' <summary>
    ''' Written by the drop-down editors after a single selection: the ValueMember cell for
    ''' DataTable rows, or the chosen object for lists.
    ''' </summary>
    Private _mSelectedValue As Object = Nothing
    Public Property SelectedValue As Object
        Get
            Return Me._mSelectedValue
        End Get
        Set(ByVal Value As Object)
            Me._mSelectedValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Written by the drop-down editors with the ListBox item chosen, which is a DataRowView for
    ''' DataTable sources.
    ''' </summary>
    Private _mSelectedItem As Object = Nothing
    Public Property SelectedItem As Object
        Get
            Return Me._mSelectedItem
        End Get
        Set(ByVal Value As Object)
            Me._mSelectedItem = Value
        End Set
    End Property


    ''' <summary>
    ''' Only the runtime type of this instance is used: GetProperties builds an EditorAttribute from
    ''' its type, so the grid creates its own editor instance of that type.
    ''' </summary>
    Public Property CustomEditor() As UITypeEditor
        Get
            Return Me._mCustomEditor
        End Get
        Set(ByVal Value As UITypeEditor)
            Me._mCustomEditor = Value
        End Set
    End Property

    Private _mCustomEditor As UITypeEditor = Nothing

    ''' <summary>
    ''' As with CustomEditor, GetProperties passes only this converter's type to a
    ''' TypeConverterAttribute. The constructor always fills it from the default value's type, or
    ''' from String.
    ''' </summary>
    Public Property CustomTypeConverter() As TypeConverter
        Get
            Return Me._mCustomTypeConverter
        End Get
        Set(ByVal Value As TypeConverter)
            Me._mCustomTypeConverter = Value
        End Set
    End Property

    Private _mCustomTypeConverter As TypeConverter = Nothing

    ''' <summary>
    ''' Extra attributes appended after the ones GetProperties builds from the other fields.
    ''' </summary>
    Public Property Attributes() As AttributeCollection
        Get
            Return Me._mCustomAttributes
        End Get
        Set(ByVal Value As AttributeCollection)
            Me._mCustomAttributes = Value
        End Set
    End Property

    Private _mCustomAttributes As AttributeCollection = Nothing

    ''' <summary>
    ''' Derives type and converter from default_value. For example, an Integer 5 gives TypeName for
    ''' System.Int32 and the Int32 converter, while Nothing falls back to String for both.
    ''' </summary>
    Public Sub New(ByVal name As String, _
                    ByVal display_name As String, _
                    ByVal description As String, _
                    ByVal category As String, _
                    ByVal default_value As Object, _
                    ByVal is_read_only As Boolean)

        Me._mName = name
        Me._mDisplayName = display_name
        Me._mDescription = description
        Me._mCategory = category
        Me._mDefaultValue = default_value
        Me._mIsReadOnly = is_read_only
        If Not Me._mDefaultValue Is Nothing Then
            Me._mTypeName = Me._mDefaultValue.GetType().AssemblyQualifiedName
            Me._mCustomTypeConverter = TypeDescriptor.GetConverter(Me._mDefaultValue.GetType())
        Else
            Me._mTypeName = GetType(String).AssemblyQualifiedName
            Me._mCustomTypeConverter = TypeDescriptor.GetConverter(GetType(String))
        End If
        Me._mPosition = 0

    End Sub

End Class

''' <summary>
''' Binds one unEdPropertyItem to the grid. Every value method ignores the component argument and
''' works on the item's DefaultValue, so a descriptor sees the same value whatever object the grid
''' passes.
''' </summary>
Friend Class unEdPropertyDescriptor
    Inherits PropertyDescriptor

    Private _mItem As unEdPropertyItem

    Public Sub New(ByVal item As unEdPropertyItem, ByVal attrs As Attribute())
        ' The descriptor's Name comes from item.Name, and GetProperties sorts the collection by
        ' these names.
        MyBase.New(item.Name, attrs)

        Me._mItem = item
    End Sub

    Public ReadOnly Property Item() As unEdPropertyItem
        Get
            Return Me._mItem
        End Get
    End Property

    ''' <summary>
    ''' Type.GetType returns Nothing when TypeName cannot be resolved from the loaded assemblies.
    ''' </summary>
    Public Overrides ReadOnly Property PropertyType() As Type
        Get
            Return Type.GetType(Me._mItem.TypeName)
        End Get
    End Property

    ''' <summary>
    ''' Reports the item class as the component type, although values are never read from the
    ''' component.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentType() As Type
        Get
            Return Me._mItem.GetType()
        End Get
    End Property

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return Me._mItem.DefaultValue
    End Function

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        Me._mItem.DefaultValue = value
    End Sub


    Public Overrides Sub ResetValue(ByVal component As Object)
        SetValue(component, Me._mItem.DefaultValue)
    End Sub

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return Me._mItem.IsReadOnly
        End Get
    End Property


    ''' <summary>
    ''' With a Nothing default this returns False early, so Equals is never called on a Nothing
    ''' value.
    ''' </summary>
    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        If Me._mItem.DefaultValue Is Nothing Then
            Return False
        Else
            Return Not (GetValue(component).Equals(Me._mItem.DefaultValue))
        End If
    End Function

    ''' <summary>
    ''' Returns False when both the value and the default are Nothing; otherwise the value is
    ''' compared with Equals.
    ''' </summary>
    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        Dim value As Object = GetValue(component)
        If Me._mItem.DefaultValue Is Nothing AndAlso value Is Nothing Then
            Return False
        Else
            Return Not value.Equals(Me._mItem.DefaultValue)
        End If
    End Function

End Class

''' <summary>
''' Presents the items in Properties as the properties of this object to TypeDescriptor consumers
''' such as the property grid. All members except GetDefaultProperty and GetProperties delegate to
''' TypeDescriptor with noCustomTypeDesc True. That returns this class's own metadata without
''' calling back into this descriptor.
''' </summary>
Friend Class unEdPropertyBag

    Implements ICustomTypeDescriptor

    Private _mDefaultProperty As unEdPropertyItem = Nothing

    Public Property DefaultProperty() As unEdPropertyItem
        Get
            Return Me._mDefaultProperty
        End Get
        Set(ByVal Value As unEdPropertyItem)
            Me._mDefaultProperty = Value
        End Set
    End Property

    ''' <summary>
    ''' The bag owns this list. Properties hands out the same instance, so items added by callers
    ''' appear on the next GetProperties call.
    ''' </summary>
    Private _mProperties As New List(Of unEdPropertyItem)

    Public ReadOnly Property Properties() As List(Of unEdPropertyItem)
        Get
            Return Me._mProperties
        End Get
    End Property

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    ''' <summary>
    ''' Builds a fresh descriptor with no attributes for DefaultProperty. The item must already be
    ''' in Properties; otherwise IndexOf gives -1 and the indexer throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Dim prop As PropertyDescriptor = Nothing
        Dim item As unEdPropertyItem = Nothing
        If Not Me.DefaultProperty Is Nothing Then
            Dim index As Integer = Me.Properties.IndexOf(Me.DefaultProperty)
            item = Me.Properties(index)
            If Not item Is Nothing Then
                prop = New unEdPropertyDescriptor(item, Nothing)

            End If
        End If
        Return prop
    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)

    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    ''' <summary>
    ''' In VB, New Attribute(0) {} is a one-element array holding Nothing. The overload below never
    ''' reads its argument, so the filter has no effect.
    ''' </summary>
    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return Me.GetProperties(New Attribute(0) {})
    End Function

    ''' <summary>
    ''' Builds one descriptor per item in list order, attaching only the attributes whose source
    ''' fields are set. It then re-orders the collection by each item's Position.
    ''' </summary>
    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties

        Dim properties As New List(Of PropertyDescriptor)
        Dim propertyOrderPairs As New List(Of PropertyOrderPair)

        For Each item As unEdPropertyItem In Me.Properties
            Dim attrs As New ArrayList
            If Not item.DisplayName Is Nothing Then
                attrs.Add(New DisplayNameAttribute(item.DisplayName))
            End If

            If Not item.Description Is Nothing Then
                attrs.Add(New DescriptionAttribute(item.Description))
            End If

            If Not item.Category Is Nothing Then
                attrs.Add(New CategoryAttribute(item.Category))
            End If
            If Not item.ListOfObject Is Nothing Then
                ' The list editor, the DataTable editor and CustomEditor can each add an
                ' EditorAttribute for UITypeEditor, so an item may carry more than one editor
                ' attribute.
                attrs.Add(New EditorAttribute(GetType(unEdListTypeEditor), GetType(UITypeEditor)))
            End If
            If Not item.Datasource Is Nothing Then
                attrs.Add(New EditorAttribute(GetType(unEdDataTableTypeEditor), GetType(UITypeEditor)))
            End If
            If Not item.CustomEditor Is Nothing Then
                attrs.Add(New EditorAttribute(item.CustomEditor.GetType(), GetType(UITypeEditor)))
            End If
            If Not item.CustomTypeConverter Is Nothing Then
                attrs.Add(New TypeConverterAttribute(item.CustomTypeConverter.GetType()))
            End If



            ' The same attribute instance is added to the descriptor and used for the sort key
            ' below, so grid metadata and ordering agree.
            Dim PropertyOrder As New PropertyOrderAttribute(item.Position)
            attrs.Add(PropertyOrder)

            If Not item.Attributes Is Nothing Then
                attrs.AddRange(item.Attributes)
            End If

            ' ArrayList.ToArray(Type) returns a typed Attribute array, which the descriptor
            ' constructor needs.
            Dim attributesArray() As Attribute = attrs.ToArray(GetType(Attribute))
            Dim prop As New unEdPropertyDescriptor(item, attributesArray)
            properties.Add(prop)

            ' Pairs the descriptor name with its order; the pairs' own comparison decides how
            ' equal orders are ranked.
            Dim propertyOrderPair As New PropertyOrderPair(prop.Name, PropertyOrder.Order)
            propertyOrderPairs.Add(propertyOrderPair)

        Next

        ' Now turn the List of Property Descriptors into an Array
        Dim props() As PropertyDescriptor = properties.ToArray()


        ' The collection starts in list order; Sort below returns a new, re-ordered collection.
        Dim descriptorCollection As New PropertyDescriptorCollection(props)

        ' Now sort the PropertyOrderPairs
        propertyOrderPairs.Sort()

        ' Then return the sorted names...
        Dim sortedNames As New List(Of String)
        For Each propertyOrderPair As PropertyOrderPair In propertyOrderPairs
            sortedNames.Add(propertyOrderPair.Name)
        Next

        ' Sort(String()) places the named descriptors first, in the order given. Every descriptor
        ' is named here, so the result follows the sorted pairs. For example, Positions 2, 0 and 1
        ' for items A, B and C give B, C, A.
        Return descriptorCollection.Sort(sortedNames.ToArray())

    End Function

    ''' <summary>
    ''' The bag is the owner of every descriptor; the descriptors ignore it anyway.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me

    End Function
End Class

''' <summary>
''' Drop-down editor that lists the rows of an item's DataTable and records the chosen row. The grid
''' shows the chosen row's display text, while the key goes to the item's SelectedValue.
''' </summary>
Friend Class unEdDataTableTypeEditor
    Inherits UITypeEditor

    ''' <summary>
    ''' One ListBox per editor instance is reused across edits. It is cleared each time, and its
    ''' handler is added before and removed after each drop-down, so handlers do not pile up.
    ''' </summary>
    Private WithEvents _mList As New ListBox
    ''' <summary>
    ''' Set by the initial match in EditValue or by the SelectedIndexChanged handler, then copied to
    ''' the item's SelectedValue.
    ''' </summary>
    Private _mSelectedValue As Object = Nothing

    Private _mEditorService As IWindowsFormsEditorService

    ''' <summary>
    ''' Returns DropDown only when there is an instance to edit; with no context the grid shows no
    ''' editor button.
    ''' </summary>
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If Not context Is Nothing AndAlso Not context.Instance Is Nothing Then
            Return UITypeEditorEditStyle.DropDown
        End If
        Return UITypeEditorEditStyle.None
    End Function

    <RefreshPropertiesAttribute( _
        RefreshProperties.All)> _
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, _
            ByVal provider As IServiceProvider, _
            ByVal value As Object) _
        As Object
        Try

        
            If Not context Is Nothing AndAlso _
                Not provider Is Nothing AndAlso _
                Not context.Instance Is Nothing Then
                Me._mEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
                If Not Me._mEditorService Is Nothing Then
                    ' The cast means this editor only works on properties created by
                    ' unEdPropertyBag.
                    Dim item As unEdPropertyItem = CType(context.PropertyDescriptor, unEdPropertyDescriptor).Item
                    With Me._mList
                        .BorderStyle = BorderStyle.None
                        .IntegralHeight = True
                        .SelectionMode = SelectionMode.One

                        ' DisplayMember and ValueMember are set before rows are added, so each
                        ' DataRowView shows the chosen column.
                        If Not item.DisplayMember Is Nothing Then
                            .DisplayMember = item.DisplayMember
                        End If
                        If Not item.ValueMember Is Nothing Then
                            .ValueMember = item.ValueMember
                        End If
                        .Items.Clear()
                        Dim objDataTable As DataTable = item.Datasource
                        Dim objView As DataView
                        objView = objDataTable.DefaultView
                        Dim objRow As DataRowView
                        ' Items come from DefaultView, so any sort or filter set on that view
                        ' decides what the list shows and in what order.
                        For Each objRow In objView
                            .Items.Add(objRow)
                        Next

                        If Not value Is Nothing Then
                            If value.GetType Is GetType(String) Then
                                ' Quotes are doubled for the DataTable.Select expression. For
                                ' example, DisplayMember Name and value it's give the filter
                                ' Name='it''s'.
                                Dim objFindRows() As DataRow = objDataTable.Select(String.Format("{0}='{1}'", .DisplayMember, value.ToString.Replace("'", "''")))
                                If objFindRows.Count > 0 Then
                                    Me._mSelectedValue = objFindRows(0)(item.ValueMember)
                                    ' The index comes from the table's Rows while the list was
                                    ' filled from DefaultView, so it points to the same row only
                                    ' when the view keeps table order. It is set before the
                                    ' handler is attached, so it cannot close the drop-down early.
                                    .SelectedIndex = objDataTable.Rows.IndexOf(objFindRows(0))

                                End If

                            End If
                        End If
                    End With
                    ' Attached only for this drop-down: a click sets the value and closes the
                    ' list.
                    AddHandler Me._mList.SelectedIndexChanged, AddressOf SelectedItem
                    ' DropDownControl blocks until CloseDropDown is called, by the handler or when
                    ' the user leaves the list.
                    Me._mEditorService.DropDownControl(Me._mList)
                    ' The property value becomes the list's display text, not the key. The row and
                    ' its ValueMember go to the item's SelectedItem and SelectedValue.
                    If Me._mList.SelectedIndices.Count = 1 Then
                        item.SelectedItem = Me._mList.SelectedItem
                        item.SelectedValue = Me._mSelectedValue
                        value = Me._mList.Text
                    End If
                    Me._mEditorService.CloseDropDown()
                    RemoveHandler Me._mList.SelectedIndexChanged, AddressOf SelectedItem

                Else
                    Return MyBase.EditValue(provider, value)
                End If
            Else
                Return MyBase.EditValue(provider, value)
            End If
        Catch ex As Exception
            ' Errors are logged and the method falls through. It returns the incoming value unless
            ' the list text was already assigned.
            Call GlobalWriteError("unEdDataTableTypeEditor:EditValue", ex, "", "unEd")
        End Try
        Return value
    End Function


    ''' <summary>
    ''' Reads the ValueMember cell from the chosen DataRowView, then closes the drop-down so
    ''' EditValue can continue.
    ''' </summary>
    Private Sub SelectedItem(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me._mEditorService IsNot Nothing Then
            If Me._mList.SelectedItem IsNot Nothing Then
                Me._mSelectedValue = CType(Me._mList.SelectedItem, DataRowView).Row(Me._mList.ValueMember)
            End If
            Me._mEditorService.CloseDropDown()
        End If
    End Sub
End Class

''' <summary>
''' Drop-down editor that lists the objects in an item's ListOfObject. The chosen object goes to the
''' item's SelectedItem and SelectedValue, and its display text becomes the property value.
''' </summary>
Friend Class unEdListTypeEditor
    Inherits UITypeEditor

    Private WithEvents _mList As New ListBox
    Private _mSelectedValue As Object = Nothing

    Private _mEditorService As IWindowsFormsEditorService
    ' generic editor used to chose any object from a given list of Object

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If Not context Is Nothing AndAlso Not context.Instance Is Nothing Then
            Return UITypeEditorEditStyle.DropDown
        End If
        Return UITypeEditorEditStyle.None
    End Function

    <RefreshPropertiesAttribute( _
        RefreshProperties.All)> _
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, _
            ByVal provider As IServiceProvider, _
            ByVal value As Object) _
        As Object
        Try
            If Not context Is Nothing AndAlso _
                Not provider Is Nothing AndAlso _
                Not context.Instance Is Nothing Then
                Me._mEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
                If Not Me._mEditorService Is Nothing Then
                    Dim item As unEdPropertyItem = CType(context.PropertyDescriptor, unEdPropertyDescriptor).Item
                    With Me._mList
                        .BorderStyle = BorderStyle.None
                        .IntegralHeight = True
                        .SelectionMode = SelectionMode.One
                        .Items.Clear()
                        If Not item.ListOfObject Is Nothing Then
                            If item.ListOfObject.Count > 0 Then
                                For i As Integer = 0 To item.ListOfObject.Count - 1
                                    .Items.Add(item.ListOfObject(i))
                                Next
                            End If
                        End If
                        If Not value Is Nothing Then
                            ' IndexOf matches with Equals; a value not in the list gives -1, which
                            ' leaves nothing selected. This runs before the handler is attached,
                            ' so it cannot close the drop-down.
                            .SelectedIndex = item.ListOfObject.IndexOf(value)
                        End If

                    End With
                    AddHandler Me._mList.SelectedIndexChanged, AddressOf SelectedItem
                    Me._mEditorService.DropDownControl(Me._mList)
                    If Me._mList.SelectedIndices.Count = 1 Then
                        item.SelectedItem = Me._mList.SelectedItem
                        item.SelectedValue = Me._mSelectedValue
                        ' The grid value becomes the ListBox text, the displayed string of the
                        ' object, while the object itself is stored on the item.
                        value = Me._mList.Text
                    End If
                    Me._mEditorService.CloseDropDown()
                    RemoveHandler Me._mList.SelectedIndexChanged, AddressOf SelectedItem

                Else
                    Return MyBase.EditValue(provider, value)
                End If
            Else
                Return MyBase.EditValue(provider, value)
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdListTypeEditor:EditValue", ex, "", "unEd")
        End Try
        Return value
    End Function


    ''' <summary>
    ''' Stores the chosen object itself as the selected value, then closes the drop-down.
    ''' </summary>
    Private Sub SelectedItem(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me._mEditorService IsNot Nothing Then
            If Me._mList.SelectedItem IsNot Nothing Then
                Me._mSelectedValue = Me._mList.SelectedItem
            End If
            Me._mEditorService.CloseDropDown()
        End If
    End Sub
End Class

''' <summary>
''' Modal editor for a feature's graphic object. It opens either the polyline form or the general
''' grid-edit form for the feature that TableName and FeatureIndex name. The result is then re-read
''' from objTables, so the forms are expected to write their changes into that table.
''' </summary>
Friend Class unEdGraphicObjectTypeEditor
    Inherits UITypeEditor
    Private _mSelectedValue As Object = Nothing
    Private _mEditorService As IWindowsFormsEditorService
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If Not context Is Nothing AndAlso Not context.Instance Is Nothing Then
            Return UITypeEditorEditStyle.Modal
        End If
        Return UITypeEditorEditStyle.None
    End Function
    <RefreshPropertiesAttribute( _
        RefreshProperties.All)> _
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, _
            ByVal provider As IServiceProvider, _
            ByVal value As Object) _
        As Object
        Try
            If Not context Is Nothing AndAlso _
                Not provider Is Nothing AndAlso _
                Not context.Instance Is Nothing Then
                Me._mEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
                If Not Me._mEditorService Is Nothing Then

                    Dim item As unEdPropertyItem = CType(context.PropertyDescriptor, unEdPropertyDescriptor).Item

                    Dim frmGridEdit As System.Windows.Forms.Form
                    ' The polyline form is used only for Edge features while bUsePolylineEditor is
                    ' True; every other case gets the grid-edit form filled for page 0.
                    If objTables(item.TableName).FeatureType = enumFeatureType.Edge And bUsePolylineEditor = True Then
                        frmGridEdit = New unEdFrmPolylineEdit
                        Dim frmSpecific As unEdFrmPolylineEdit = frmGridEdit
                        frmSpecific.TableName = item.TableName
                        frmSpecific.FeatureIndex = item.FeatureIndex
                    Else
                        frmGridEdit = New unEdFrmGridEdit
                        Dim frmSpecific As unEdFrmGridEdit = frmGridEdit
                        frmSpecific.TableName = item.TableName
                        frmSpecific.FeatureIndex = item.FeatureIndex
                        frmSpecific.FillPropertyGrid(0, Nothing, Nothing)
                    End If
                    ' The editor service shows the form modally, relative to the grid.
                    Me._mEditorService.ShowDialog(frmGridEdit)
                    ' A form shown with ShowDialog is not disposed when it closes, so it is
                    ' disposed here before the value is read back.
                    frmGridEdit.Dispose()
                    ' Read back whatever the dialog result was, so Cancel returns the table's
                    ' current graphic object.
                    value = objTables(item.TableName).Features(item.FeatureIndex).GraphicObject
                Else
                    Return MyBase.EditValue(provider, value)
                End If
            Else
                Return MyBase.EditValue(provider, value)
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdGraphicObjectTypeEditor:EditValue", ex, "", "unEd")
        End Try

        Return value
    End Function

End Class
''' <summary>
''' Modal style editor. With an empty TableName it edits the style held in the item's DefaultValue;
''' otherwise the form works on the feature in objTables. Only an OK result changes the value.
''' </summary>
Friend Class unEdGraphicObjectStyleTypeEditor
    Inherits UITypeEditor
    Private _mSelectedValue As Object = Nothing
    Private _mEditorService As IWindowsFormsEditorService
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If Not context Is Nothing AndAlso Not context.Instance Is Nothing Then
            Return UITypeEditorEditStyle.Modal
        End If
        Return UITypeEditorEditStyle.None
    End Function
    <RefreshPropertiesAttribute( _
        RefreshProperties.All)> _
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, _
            ByVal provider As IServiceProvider, _
            ByVal value As Object) _
        As Object
        Try
            If Not context Is Nothing AndAlso _
                Not provider Is Nothing AndAlso _
                Not context.Instance Is Nothing Then
                Me._mEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
                If Not Me._mEditorService Is Nothing Then

                    Dim item As unEdPropertyItem = CType(context.PropertyDescriptor, unEdPropertyDescriptor).Item

                    ' Shown with its own ShowDialog, not through the editor service as the other
                    ' modal editors do.
                    Dim frmStyle As New unEdFrmStyle
                    frmStyle.TableName = item.TableName
                    frmStyle.FeatureIndex = item.FeatureIndex
                    ' A zero-length table name means there is no feature behind the item, so the
                    ' form is seeded with the style held in DefaultValue.
                    If item.TableName.Length < 1 Then
                        frmStyle.GraphicObjectStyle = CType(item.DefaultValue, IGraphicObjectStyle)
                    End If
                    If frmStyle.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        If item.TableName.Length < 1 Then
                            value = frmStyle.GraphicObjectStyle
                            ' DefaultValue is also updated because the descriptor reads the live
                            ' value from it.
                            item.DefaultValue = frmStyle.GraphicObjectStyle
                        Else
                            ' For a feature, the form is expected to have written the style into
                            ' objTables, and both value and DefaultValue are read back from there.
                            value = objTables(item.TableName).Features(item.FeatureIndex).Style
                            item.DefaultValue = objTables(item.TableName).Features(item.FeatureIndex).Style
                        End If

                    End If
                    frmStyle.Dispose()

                Else
                    Return MyBase.EditValue(provider, value)
                End If
            Else
                Return MyBase.EditValue(provider, value)
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdGraphicObjectStyleTypeEditor:EditValue", ex, "", "unEd")
        End Try

        Return value
    End Function

End Class
''' <summary>
''' Modal editor that opens the grid-edit form on its network page for one feature. After the dialog
''' it returns the feature's FromConnection from objTables.
''' </summary>
Friend Class unEdFromConnectionTypeEditor
    Inherits UITypeEditor
    Private _mSelectedValue As Object = Nothing
    Private _mEditorService As IWindowsFormsEditorService
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If Not context Is Nothing AndAlso Not context.Instance Is Nothing Then
            Return UITypeEditorEditStyle.Modal
        End If
        Return UITypeEditorEditStyle.None
    End Function
    <RefreshPropertiesAttribute( _
        RefreshProperties.All)> _
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, _
            ByVal provider As IServiceProvider, _
            ByVal value As Object) _
        As Object
        Try
            If Not context Is Nothing AndAlso _
                Not provider Is Nothing AndAlso _
                Not context.Instance Is Nothing Then
                Me._mEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
                If Not Me._mEditorService Is Nothing Then

                    Dim item As unEdPropertyItem = CType(context.PropertyDescriptor, unEdPropertyDescriptor).Item
                    Dim frmGridEdit As New unEdFrmGridEdit
                    With frmGridEdit
                        .TableName = item.TableName
                        .FeatureIndex = item.FeatureIndex
                        ' The form is filled for the network page before it is shown.
                        .FillPropertyGrid(enumObjectEditPage.objNetwork, Nothing, Nothing)

                        Me._mEditorService.ShowDialog(frmGridEdit)
                        ' Read back whatever the dialog result was, so the table's current
                        ' connection is returned even on Cancel.
                        value = objTables(item.TableName).Features(item.FeatureIndex).FromConnection
                        .Dispose()
                    End With
                Else
                    Return MyBase.EditValue(provider, value)
                End If
            Else
                Return MyBase.EditValue(provider, value)
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFromConnectionTypeEditor:EditValue", ex, "", "unEd")
        End Try

        Return value
    End Function

End Class
