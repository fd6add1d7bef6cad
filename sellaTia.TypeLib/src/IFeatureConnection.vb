''' <summary>
''' A link from a feature to another one, by table name and sellaTiaID; FeatureAddress is the
''' position along the target.
''' </summary>
Public Interface IFeatureConnection
    Property FeatureTable As String
    Property FeatureID As String
    Property FeatureAddress As Single
    ReadOnly Property IsValid As Boolean
    Sub Copy(obj As IFeatureConnection)
    Function Equals(value As IFeatureConnection) As Boolean
End Interface
