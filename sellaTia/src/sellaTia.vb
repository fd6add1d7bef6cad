' Supplies the property-grid plumbing: a modal editor for a feature's connection, converters that
' show connections and points as text, and an attribute with a comparable pair for ordering
' properties. The editor reads the table name and feature index from the grid's property
' descriptor and opens an edit form for that feature. It then reads the connection back from the
' global table collection. Properties are ordered by their number first and then by name. Editor
' errors are logged, and the incoming value is returned unchanged.
Option Explicit On
Imports System.Globalization
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

#Region "TypeEditor"

Friend Class unEdToConnectionTypeEditor : Inherits UITypeEditor
    Private _mSelectedValue As Object = Nothing
    Private _mEditorService As IWindowsFormsEditorService

    ''' <summary>
    ''' The style is Modal only when there is a context with an instance; otherwise None, so the
    ''' grid shows no edit button.
    ''' </summary>
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If Not context Is Nothing AndAlso Not context.Instance Is Nothing Then
            Return UITypeEditorEditStyle.Modal
        End If
        Return UITypeEditorEditStyle.None
    End Function
    <RefreshProperties(RefreshProperties.All)> _
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Try
            ' Without a context, provider or instance, the base editor returns the value
            ' untouched.
            If (context Is Nothing OrElse provider Is Nothing OrElse context.Instance Is Nothing) Then
                Return MyBase.EditValue(provider, value)
            End If
            _mEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
            If (_mEditorService Is Nothing) Then
                Return MyBase.EditValue(provider, value)
            End If

            ' Assumes the descriptor is an unEdPropertyDescriptor; any other kind throws, which
            ' the Catch logs before returning the original value.
            Dim prop_value As unEdPropertyItem = CType(context.PropertyDescriptor, unEdPropertyDescriptor).Item
            Using my_container As unEdFrmGridEdit = New unEdFrmGridEdit
                my_container.TableName = prop_value.TableName
                my_container.FeatureIndex = prop_value.FeatureIndex
                my_container.FillPropertyGrid(5, Nothing, Nothing)
                ' ShowDialog blocks until the form closes, and the Using block disposes the form
                ' afterwards.
                _mEditorService.ShowDialog(my_container)
            End Using
            ' The result is re-read from the global tables by name and index rather than taken
            ' from the form, so changes the form made to that feature are picked up.
            value = unEdDeclare.objTables.Item(prop_value.TableName).Features.Item(prop_value.FeatureIndex).ToConnection
        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdToConnectionTypeEditor:EditValue", ex, "", "unEd")
        End Try
        Return value
    End Function
End Class
#End Region

#Region "TypeConvertors"
Friend Class unEdBrowsableTypeConverter : Inherits StringConverter
    Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        ' Reports every destination type as supported; non-string targets fall through to the base
        ' converter.
        Return True
    End Function
    Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If destinationType Is GetType(String) Then
            ' Example: FeatureID "12" and FeatureTable "Roads" display as "12, Roads". An empty ID
            ' shows "???", and anything that is not a connection, including Nothing, shows
            ' "(...)".
            If TypeOf value Is clsFeatureConnection Then
                If Not value Is Nothing Then
                    If CType(value, clsFeatureConnection).FeatureID.Length > 0 Then
                        Return String.Format("{0}, {1}", CType(value, clsFeatureConnection).FeatureID, CType(value, clsFeatureConnection).FeatureTable)
                    Else
                        Return "???"
                    End If
                End If
            End If
            Return "(...)"
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
End Class

''' <summary>
''' Text form of a point is "X;Y;Z", and it expands in the grid to show its members.
''' </summary>
Friend Class unEdPointTypeConverter : Inherits ExpandableObjectConverter
    Public Overloads Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, _
    ByVal sourceType As System.Type) As Boolean
        If sourceType Is GetType(String) Then Return True
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function
    Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            ' Needs at least three semicolon-separated parts; fewer throws, extras are ignored.
            ' Numbers parse with the current culture, so "1.5;2;3" gives the point (1.5, 2, 3).
            Dim v() As String = CStr(value).Split(";"c)
            Return New sellaTia.TypeLib.unEdPoint(Double.Parse(v(0)), Double.Parse(v(1)), Double.Parse(v(2)))
        End If

        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If destinationType Is GetType(String) Then
            With CType(value, sellaTia.TypeLib.unEdPoint)
                ' Concatenation formats each double with the current culture, matching how
                ' ConvertFrom parses. Because the separator is a semicolon, decimal commas still
                ' split correctly.
                Return .X & ";" & .Y & ";" & .Z
            End With
        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
End Class


#End Region

#Region "PropertyOrder"
#Region "Attribute"
''' <summary>
''' Only properties take this attribute, and its number sets their place in the grid.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
    Friend Class PropertyOrderAttribute : Inherits Attribute
    Private _mOrder As Integer

    Public Sub New(ByVal int_order As Integer)
        _mOrder = int_order
    End Sub

    Public ReadOnly Property Order() As Integer
        Get
            Return _mOrder
        End Get
    End Property
End Class
#End Region


#Region "NameOrderPair"
''' <summary>
''' Pairs a property name with its order number so that sorting a list gives ascending order, with
''' ties broken by name.
''' </summary>
Friend Class PropertyOrderPair : Implements IComparable

    Private _mOrder As Integer
    Private _mName As String

    Public Sub New(ByVal str_name As String, ByVal int_order As Integer)
        _mName = str_name
        _mOrder = int_order
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _mName
        End Get
    End Property

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' The cast assumes the other object is also a PropertyOrderPair.
        Dim int_other_order As Integer = CType(obj, PropertyOrderPair)._mOrder
        If int_other_order = _mOrder Then
            Dim str_other_name As String = CType(obj, PropertyOrderPair)._mName
            ' Equal orders compare by name, so (B,1) sorts after (A,1). With different orders,
            ' (A,2) against (B,1) returns 1, which puts order 1 first.
            Return System.String.Compare(_mName, str_other_name)
        ElseIf int_other_order > _mOrder Then
            Return -1
        End If
        Return 1
    End Function
End Class
#End Region

#End Region
