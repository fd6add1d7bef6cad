' Holds the records that the MIKE11 import parses from network, cross-section and boundary text
' files before turning them into feature tables. Points are keyed by name, and each branch lists
' its points by those names in order, so geometry for branches, connections, cross-sections and
' boundaries is looked up from point records through a branch. Point and branch constructors set
' -1 for chainages not yet read, and that value stays when a number fails to parse. Branch,
' cross-section and boundary branch names are stored upper case so they match the branch
' dictionary keys.
Partial Module unEdImportMIKE11

#Region " Private classes for import of MIKE11 files "

    Private Class cM11Point

        Public name As String
        Public pt As sellaTia.TypeLib.unEdPoint
        Public chainage As Double
        Public type As Integer
        Public is_feature As Boolean

        Public Sub New(ByVal new_name As String)
            name = new_name
            pt = New sellaTia.TypeLib.unEdPoint
            chainage = -1.0R
            type = 0
            is_feature = False
        End Sub

    End Class

    Private Class cM11Branch

        Public name As String
        Public topo_id As String
        Public upstr_chainage As Double
        Public dwnstr_chainage As Double
        Public flow_direction As Integer
        Public max_dx As Integer
        Public type As Integer
        Public upstr_connection_branch As String
        Public upstr_connection_chainage As Double
        Public upstr_connection_index As Integer
        Public dwnstr_connection_branch As String
        Public dwnstr_connection_chainage As Double
        Public dwnstr_connection_index As Integer
        ''' <summary>
        ''' Point names in file order: the first and last are the branch ends, and neighbouring
        ''' entries form the segments along which a chainage is located by comparing point
        ''' chainages.
        ''' </summary>
        Public list_of_points As List(Of String)
        Public list_of_cs_chainages As List(Of Double)

        Public Sub New(ByVal new_name As String)
            name = new_name
            topo_id = String.Empty
            upstr_chainage = -1.0R
            dwnstr_chainage = -1.0R
            flow_direction = 0
            max_dx = 0
            type = 0
            ' An empty string means no upstream link; connection features are only built when the
            ' name is non-empty and exists in the branch dictionary.
            upstr_connection_branch = String.Empty
            upstr_connection_chainage = -1.0R
            upstr_connection_index = -1
            dwnstr_connection_branch = String.Empty
            dwnstr_connection_chainage = -1.0R
            dwnstr_connection_index = -1
            list_of_points = New List(Of String)
            ' Computational setup appends chainages here and drops a leading value equal to the
            ' current last one, e.g. 0,100 then 100,200 gives 0,100,200.
            list_of_cs_chainages = New List(Of Double)
        End Sub

    End Class

    Private Class cM11CrossSection

        Public branch_name As String
        Public branch_topo_id As String
        Public chainage As Double
        Public flow_direction As Integer
        Public datum As Double
        Public radius_type As Integer
        Public cross_section_id As String

        ''' <summary>
        ''' Four parallel lists, one entry per profile row: offset x, level z, r (1.0 when
        ''' unreadable) and marker m.
        ''' </summary>
        Public profile_x As List(Of Double)
        Public profile_z As List(Of Double)
        Public profile_r As List(Of Double)
        ''' <summary>
        ''' Marker codes are 1 left, 2 centre, 3 right and 0 other; missing codes fall back to row
        ''' 0, the last row and the rounded midpoint, e.g. left 0 and right 5 give centre 2.
        ''' </summary>
        Public profile_m As List(Of Integer)

        Public Sub New(ByVal new_name As String, ByVal new_chainage As Double)
            branch_name = new_name
            branch_topo_id = String.Empty
            chainage = new_chainage
            flow_direction = 0
            datum = 0.0R
            radius_type = 0
            cross_section_id = String.Empty
            profile_x = New List(Of Double)
            profile_z = New List(Of Double)
            profile_r = New List(Of Double)
            profile_m = New List(Of Integer)
        End Sub

    End Class

    Private Class cM11Boundary

        ''' <summary>
        ''' Selects the boundary group (0 open to 5 closed), and type selects the label within it;
        ''' pairs without a label leave the type column blank.
        ''' </summary>
        Public description As Integer
        Public type As Integer
        Public branch_name As String
        Public chainage As Double
        ''' <summary>
        ''' 0 means a time-series file kept in inflow_file and inflow_ts_info; any other value means
        ''' a constant in inflow_value.
        ''' </summary>
        Public inflow_ts_type As Integer
        Public inflow_file As String
        Public inflow_value As Double
        Public inflow_ts_info As String

        Public Sub New(ByVal new_name As String, ByVal new_chainage As Double)
            'create new Boundary object
            description = 0
            type = 0
            branch_name = new_name
            chainage = new_chainage
            inflow_ts_type = 0
            inflow_file = String.Empty
            inflow_value = 0.0R
            inflow_ts_info = String.Empty
        End Sub

    End Class

#End Region

End Module
