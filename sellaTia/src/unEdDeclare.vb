''' <summary>
''' Holds the program's shared global state: application and project information, licence flags,
''' drawing settings, GDAL options and the collections that make up the open project.
''' SaveSQLiteDataFile writes each project collection to its own table, with keys taken from list
''' position or dictionary order. LoadSQLiteDataFile empties the project and then refills these
''' collections. objTablesToDelete carries the names of removed tables until a save commits their
''' dropping. The structures and enums below describe the entries of those collections; several enum
''' values are stored as integers, so their numbers must stay fixed for saved files to read back.
''' </summary>
Friend Module unEdDeclare
#Region "application"
    ''' <summary>
    ''' ProjectName is the path of the project file that the SQLite save and cleanup routines open.
    ''' </summary>
    Friend ApplicationInfo As structApplicationInfo
    ''' <summary>
    ''' Written as the single row of unEd_Settings on each SQLite save, with the model stored as an
    ''' integer.
    ''' </summary>
    Friend ProjectInfo As structProjectInfo
    Friend Const last_update_project_info_version As Integer = 20190606
    'base folders; SpecialFoldersCheck appends ApplicationInfo.ProductName
    Friend SpecialFolderApplicationData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    Friend SpecialFolderMyDocuments As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    Friend HiddenMenuList As New List(Of String)
    Friend LanguageDictionary As Dictionary(Of String, String) = Nothing
    Friend ListOfPlugins As New List(Of TypeLib.IPlugin)
    Friend ListOfColorSchemas As New List(Of structColorSchema)
    Friend objStyle As Style.Style
    ''' <summary>
    ''' Created when the module is initialized, so a factory is available without any setup call.
    ''' </summary>
    Friend objFactory As TypeLib.IObjectFactory = New clsObjectFactory
    Friend hBmpPublic As Bitmap
    Friend dBmpPublic As New Dictionary(Of String, Point)
    Friend MDIFormRect As Rectangle
    Friend Const DEFAULT_DPI As Single = 96
#End Region

#Region "licence"
    Friend bHaspKey As Boolean = False
    Friend bEditMode As Boolean = False
    Friend bAdmin As Boolean = False
    Friend HASP_Typ As String = String.Empty
    Friend HASP_HDP_uziv As String = String.Empty
    Friend HASP_KeyID As Integer = 0
    Friend HASP_HDP_KeyID As Integer = 0
    Friend HASP_HDP_ID As Integer = 0
    Friend ListOfLicencedModules As New List(Of structHaspKeyPrograms)
#End Region

#Region "settings (unEdApp.xml)"
    Friend SelectedObjectPen As TypeLib.IPen
    Friend SelectedObjectBrush As TypeLib.IBrush
    Friend JustEditedObjectPen As TypeLib.IPen
    Friend JustEditedObjectBrush As TypeLib.IBrush
    Friend bShowRegionToConnection As Boolean
    Friend RegionToConnectionPen As TypeLib.IPen
    Friend bShowPointToConnection As Boolean
    Friend PointToConnectionPen As TypeLib.IPen
    Friend TransparentAlphaValue As Byte
    Friend DirectionArrowHeight As Single
    Friend bEditSystemFeaturesOnly As Boolean
    Friend bMouseUpShiftKeyShowProperties As Boolean
    Friend bRewriteDefaultAttributesWhenLoadingProject As Boolean
    Friend GeocodingSnapTolerance As Single
    Friend bUsePolylineEditor As Boolean
    Friend bDrawLegendOfThematicMaps As Boolean
    Friend bGlobalStopRedrawing As Boolean = False
#End Region

#Region "GDAL"
    Friend bGDALUsable As Boolean = False
    'S-JTSK / Krovak East North
    Friend osrPresetEpsgCode As Integer = 5514
    Friend osrEPSGCodes As New List(Of Integer)
    Friend osrEPSGNames As New List(Of String)
#End Region

#Region "project objects"
    ''' <summary>
    ''' Keyed by table name; the enumeration order numbers the unEd_TableList rows on save.
    ''' </summary>
    Friend objTables As New Dictionary(Of String, clsFeatureTable)
    ''' <summary>
    ''' Names of tables to drop from the file at the next save; the list is emptied only after that
    ''' save commits.
    ''' </summary>
    Friend objTablesToDelete As New List(Of String)
    ''' <summary>
    ''' The position in each of these lists plus one becomes prim_key on save, so reordering a list
    ''' renumbers its rows.
    ''' </summary>
    Friend objDataSets As New List(Of structDatasets)
    Friend objDataRelations As New List(Of structDataRelations)
    Friend objLabelDefinition As New List(Of structLabelDef)
    Friend objThematicMaps As New List(Of structThematicMap)
    ''' <summary>
    ''' These dictionaries are saved in enumeration order, each numbered from 1.
    ''' </summary>
    Friend objRasters As New Dictionary(Of String, unEdGDALRaster)
    Friend objConRules As New List(Of structConnectivityRules)
    Friend objGrids As New Dictionary(Of String, structGrid)
    Friend objPlans As New Dictionary(Of String, unEdPlan)
    Friend objReportLayouts As New Dictionary(Of String, unEdReportLayout)
    Friend unEdSystemDataSets() As String = New String() {"unassigned"}
    Friend unEdSystemColumns() As String = New String() {"OBJECTID", "UNEDID", "SUB_TYPE", "ENABLED", "SELECTED", "FROM_FEATURE", "FROM_FEATURE_ID", "FROM_FEATURE_ADDRESS", "TO_FEATURE", "TO_FEATURE_ID", "TO_FEATURE_ADDRESS", "SHAPE", "STYLE", "DATUM"}
#End Region

#Region "structures"
    Friend Structure structApplicationInfo
        Dim ProductName As String
        Dim Description As String
        Dim Copyright As String
        Dim Version As String
        Dim Language As String
        Dim DirectoryPath As String
        Dim ProjectName As String
        Dim ConnectionString As String
    End Structure
    Friend Structure structProjectInfo
        Dim Application As String
        Dim Model As TypeLib.enumModelType
        Dim Version As Integer
    End Structure
    Friend Structure structHaspKeyPrograms
        Dim ID As Integer
        Dim Name As String
        Dim PocetLicenci As Integer
    End Structure
    Friend Structure structColorSchema
        Dim name As String
        Dim color_schema As List(Of TypeLib.IColor)
    End Structure
    Friend Structure structDatasets
        Dim name As String
        Dim description As String
        Dim parent As String
        Dim expanded As Boolean
    End Structure
    Friend Structure structDataRelations
        Dim src_table As String
        Dim src_column As String
        Dim rel_table As String
        Dim rel_column As String
        Dim show_column As String
        Dim order_column As String
    End Structure
    Friend Structure structLabelDef
        Dim source_table As String
        Dim target_table As String
        Dim target_value As String
        Dim description As String
        Dim Font As TypeLib.IFont
        Dim offset As PointF
    End Structure
    ''' <summary>
    ''' The SQLite save uses num_ranges, not the length of RangeArray, to decide how many ranges to
    ''' write, so the array must have at least num_ranges entries.
    ''' </summary>
    Friend Structure structThematicMap
        Dim name As String
        Dim src_table As String
        Dim src_column As String
        Dim thema_type As Integer
        Dim num_ranges As Integer
        Dim RangeArray() As structThematicMapRange
    End Structure
    Friend Structure structThematicMapRange
        Dim Style As TypeLib.IGraphicObjectStyle
        Dim single_value As String
        Dim min_value As Double
        Dim max_value As Double
        Dim description As String
    End Structure
    'a type of -999999 means not set
    Friend Structure structConnectivityRules
        Dim from_feature As String
        Dim from_feature_type As Integer
        Dim to_feature As String
        Dim to_feature_type As Integer
        Dim via_feature As String
        Dim via_feature_type As Integer
        Dim on_create_apply As Boolean
        Dim on_edit_apply As Boolean
        Dim to_edge_feature_action As Integer
        Dim cardinality As Integer
    End Structure
    ''' <summary>
    ''' rect_style and text_style are saved as the STYLE and TEXT_STYLE blobs, and each entry of
    ''' grid becomes one unEd_GridObjects row with its geometry as WKB.
    ''' </summary>
    Friend Structure structGrid
        Dim name As String
        Dim rect_style As TypeLib.IGraphicObjectRegionStyle
        Dim text_style As TypeLib.IGraphicObjectTextStyle
        Dim grid As List(Of structGridObjects)
    End Structure
    Friend Structure structGridObjects
        Dim name As String
        Dim description As String
        Dim graphic_object As TypeLib.IGraphicObject
    End Structure
    ''' <summary>
    ''' Each plan's canvas tables are saved one row each to unEd_PlanTables, numbered by their
    ''' position in the canvas.
    ''' </summary>
    Friend Structure structCanvasTable
        Dim Name As String
        Dim Show As Boolean
        Dim SnapMouse As Boolean
        Dim DrawVertexes As Boolean
        Dim DrawAsDefault As Boolean
        Dim DrawDirectionArrow As Boolean
        Dim ThematicMapName As String
        Dim DrawingPosition As Integer
    End Structure
    Friend Structure structEditedObject
        Dim EditedObject As Integer
        Dim EditedVertex As Integer
        Dim GraphicObject As TypeLib.IGraphicObject
        ''' <summary>
        ''' EditedVertex starts at -1, a value that no zero-based index takes.
        ''' </summary>
        Sub New(object_index As Integer, graphic As TypeLib.IGraphicObject)
            EditedObject = object_index
            EditedVertex = -1
            GraphicObject = graphic
        End Sub
    End Structure
    Friend Structure structCase
        Dim SourceValue As String
        Dim TargetValue As String
    End Structure
    Friend Structure structColumnInfo
        Dim COLUMN_NAME As String
        Dim DATA_TYPE As Integer
        Dim CHARACTER_MAXIMUM_LENGTH As Integer
    End Structure
#End Region

#Region "enums and delegates"
    Friend Enum enumLayoutType
        Individual = 0
        GlobalTemplate = 1
    End Enum
    ''' <summary>
    ''' The members after Empty count on from 0, so Image is 6 and Document is 7; these numbers are
    ''' what unEd_LayoutObjects.object_type stores.
    ''' </summary>
    Friend Enum enumLayoutObjectType
        Empty = 0
        Plan
        ThemaLegend
        SubTypeLegend
        LayoutGrid
        Text
        Image
        Document
    End Enum
    Friend Enum enumRasterType
        Bitmap = 0
        IntegerData
        FloatData
    End Enum
    ''' <summary>
    ''' PLAN_WINDOW, value 1, is the form_type written for every plan in unEd_OpenForms.
    ''' </summary>
    Friend Enum enumFormTypes
        TABLE_WINDOW = 0
        PLAN_WINDOW = 1
        LAYOUT_WINDOW = 2
    End Enum
    Friend Enum enumMainID
        AutoFeatureCreation = 0
        Geocoding = 1
    End Enum
    'modes of unEdFrmGridEdit.FillPropertyGrid
    Friend Const VariousPropertiesFromDataTable As Integer = 2
    Friend Enum enumObjectEditPage
        objNetwork = 4
    End Enum
    'unEdFrmTableEdit.WhatToShow
    Friend Enum enumShow As Short
        SelectedFeatures = 0
    End Enum
    'WhatType of ShowOpenFileDialogue / ShowSaveFileDialogue
    Friend Enum FileTypeCategory As Short
        Project = 0
    End Enum
    Friend Enum OpenFileDialogType As Short
        OpenVectorDataset = 1
    End Enum
    Friend Enum CallType As Short
        SetStructureFileSave = 2
        GetStructureFile = 5
    End Enum

    Friend Delegate Sub RefreshListOfTablesEventHandler(cnv_listTableNames As List(Of structCanvasTable))
    Friend Delegate Sub ReSetWorkingModeEventHandler(working_mode As TypeLib.enumWorkingMode)
#End Region
End Module
