''' <summary>
''' Holds a reference to one feature, made of a table name, a feature ID and a single-precision
''' address, and raises DataChanged when a property setter or Copy changes it. Every constructor
''' ends in the three-argument one, so missing values become empty strings and an address of -1.
''' IsValid and the private helpers read the shared objTables dictionary, so their results depend on
''' its contents at the time of the call. The helpers list the names of Edge and Region tables and
''' the IDs of the enabled features in one table.
''' </summary>
<Serializable()>
Friend Class clsFeatureConnection
    Implements sellaTia.TypeLib.IFeatureConnection

    'Data Changed Event Delegate and Handler
    Public Event DataChanged As DataChangedHandler

    Public Sub New()
        Call Me.New("", "", -1)
    End Sub

    Public Sub New(feature_connection As sellaTia.TypeLib.IFeatureConnection)
        ' Reads all three properties of the argument, so passing Nothing throws, whereas Copy
        ' quietly ignores Nothing.
        Call Me.New(feature_connection.FeatureTable, feature_connection.FeatureID, feature_connection.FeatureAddress)
    End Sub

    Public Sub New(feature_table_name As String, feature_objectid As String)
        Call Me.New(feature_table_name, feature_objectid, -1)
    End Sub

    Public Sub New(feature_table_name As String, feature_objectid As String, feature_address As Single)
        ' Fields are written directly, so building an object never raises DataChanged.
        _mFeatureTable = feature_table_name
        _mFeatureID = feature_objectid
        _mFeatureAddress = feature_address
    End Sub

    'Properties
    Private _mFeatureTable As String
    Public Property FeatureTable As String Implements sellaTia.TypeLib.IFeatureConnection.FeatureTable
        Get
            Return _mFeatureTable
        End Get
        Set(value As String)
            ' String.Equals treats Nothing and "" as different, so switching between them raises
            ' the event, while assigning the same value again raises nothing.
            If Not String.Equals(_mFeatureTable, value) Then
                _mFeatureTable = value
                'Signal data changed
                RaiseEvent DataChanged()
            End If
        End Set
    End Property
    Private _mFeatureID As String
    Public Property FeatureID As String Implements sellaTia.TypeLib.IFeatureConnection.FeatureID
        Get
            Return _mFeatureID
        End Get
        Set(value As String)
            If Not String.Equals(_mFeatureID, value) Then
                _mFeatureID = value
                'Signal data changed
                RaiseEvent DataChanged()
            End If
        End Set
    End Property
    Private _mFeatureAddress As Single
    Public Property FeatureAddress As Single Implements sellaTia.TypeLib.IFeatureConnection.FeatureAddress
        Get
            Return _mFeatureAddress
        End Get
        Set(value As Single)
            ' Because NaN = NaN is False, assigning NaN raises DataChanged every time, even when
            ' the address is already NaN.
            If Not _mFeatureAddress = value Then
                _mFeatureAddress = value
                'Signal data changed
                RaiseEvent DataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checks to ensure connection exists in database
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean Implements sellaTia.TypeLib.IFeatureConnection.IsValid
        Get
            ' The checks are nested so the dictionary indexer only runs for a key that exists; for
            ' example, a known table with an empty ID returns False without looking up any
            ' feature.
            If Not String.IsNullOrEmpty(_mFeatureTable) Then
                If (objTables.ContainsKey(_mFeatureTable)) Then
                    If Not String.IsNullOrEmpty(_mFeatureID) Then
                        If Not (objTables(_mFeatureTable).Feature(_mFeatureID) Is Nothing) Then
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        End Get
    End Property

    Public Sub Copy(obj As sellaTia.TypeLib.IFeatureConnection) Implements sellaTia.TypeLib.IFeatureConnection.Copy
        If (obj Is Nothing) Then Exit Sub

        ' Fields are set directly, so Copy raises exactly one DataChanged, even when no value
        ' actually differs.
        With obj
            _mFeatureTable = .FeatureTable
            _mFeatureID = .FeatureID
            _mFeatureAddress = .FeatureAddress
        End With

        'Signal data changed
        RaiseEvent DataChanged()
    End Sub

    ''' <summary>
    ''' Compares all three fields by value, with strings compared exactly; two NaN addresses count
    ''' as unequal.
    ''' </summary>
    Public Overloads Function Equals(value As sellaTia.TypeLib.IFeatureConnection) As Boolean Implements sellaTia.TypeLib.IFeatureConnection.Equals
        If Not String.Equals(_mFeatureTable, value.FeatureTable) Then Return False
        If Not String.Equals(_mFeatureID, value.FeatureID) Then Return False
        If Not _mFeatureAddress = value.FeatureAddress Then Return False
        Return True
    End Function

#Region "Copy Line Functions"
    ''' <summary>
    ''' Returns a list of all feature table names in which the copy line feature can snap to. Can be Line, Polygon or Photo Link Feature tables
    ''' </summary>
    Private Function GetListOfFeatureTables() As List(Of String)
        Dim results = New List(Of String)
        If (objTables.Count > 0) Then
            For Each kvp In objTables
                ' Only Edge and Region tables are added; tables of any other feature type are
                ' skipped.
                If (kvp.Value.FeatureType = sellaTia.TypeLib.enumFeatureType.Edge _
                    OrElse kvp.Value.FeatureType = sellaTia.TypeLib.enumFeatureType.Region) Then
                    Call results.Add(kvp.Key)
                End If
            Next
        End If
        Return results
    End Function

    ''' <summary>
    ''' Returns a list of all features within the specifed feature table name
    ''' </summary>
    Private Function GetListOfAllUNEDIDs(ByVal table_name As String) As List(Of String)
        Dim results = New List(Of String)
        If (objTables.Count > 0) AndAlso objTables.ContainsKey(table_name) Then
            ' Replaces the empty list with the IDs that match the ENABLED filter; an unknown table
            ' name returns the empty list.
            results = objTables(table_name).SelectObjectIDs("ENABLED=True")
        End If
        Return results
    End Function

#End Region

End Class
