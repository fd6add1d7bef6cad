' Represents one element placed on a report layout page and draws it, hit-tests it and exposes its
' settings to a property grid. The element can be a map plan, a thematic or sub-type legend, a
' layout grid, a text, or an image or rendered Office document. Position and Size are kept in
' layout millimetres and are turned into pixels on every draw through the caller's start point and
' NoPixelsInMM. For plans, Size, PlanScale and the two zoom vertices of mGraphicObject are kept
' consistent by the Change helpers whenever one of them is set. Many members read the parent
' layout's Type, GridName and GridIndex and the shared collections objPlans, objGrids,
' objThematicMaps and objTables, so parent has to be assigned before plan, text or grid settings
' are touched. Editing runs through FillPropertyBag to build the items, then SetPropertyValue and
' ChangeValueOfProperty to write a change back and rebuild that same bag.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports SpireDoc = Spire.Doc
Imports SpireXLS = Spire.Xls
Imports sellaTia.TypeLib
Imports System.IO

''' <summary>
''' The attribute marks the class for runtime serialization, so its instance fields, including the
''' style, graphic object, image and parent reference, are part of what a formatter that honours it
''' writes out.
''' </summary>
<Serializable()>
Friend Class unEdLayoutObject
    ''' <summary>
    ''' Selects which drawing routine Redraw calls and which setters recalculate plan geometry; with
    ''' Empty only the frame or the selection handles are drawn.
    ''' </summary>
    Private mType As enumLayoutObjectType = enumLayoutObjectType.Empty

    ''' <summary>
    ''' Top-left corner in layout millimetres, measured from the page origin that callers pass as
    ''' start; every drawing routine multiplies it by NoPixelsInMM.
    ''' </summary>
    Private mPosition As Point
    ''' <summary>
    ''' Frame width and height in the same millimetre units; for plans it is tied to the zoom span
    ''' by mPlanScale, so that span equals size times scale divided by 1000.
    ''' </summary>
    Private mSize As Size
    ''' <summary>
    ''' When true a black outline is drawn after the content, and together with mFillFrame the frame
    ''' is first filled white.
    ''' </summary>
    Private mShowFrame As Boolean = False

    ''' <summary>
    ''' For plans this holds a BOX whose vertex 0 is the top-left and vertex 1 the bottom-right of
    ''' the visible area in plan coordinates; it stays Nothing until a plan member builds it from
    ''' objPlans.
    ''' </summary>
    Private mGraphicObject As IGraphicObject
    ''' <summary>
    ''' One style object is reused for every type: text and legends cast it to a text style for
    ''' font, colour and text, and grids use it as a region style for the highlighted cell.
    ''' </summary>
    Private mStyle As IGraphicObjectStyle

    ''' <summary>
    ''' Path of the Office file whose first page or first worksheet is rendered into mImage when
    ''' OfficeFileName is set.
    ''' </summary>
    Private mDocName As String = String.Empty
    Private mCounter As Integer
    ''' <summary>
    ''' Bitmap drawn by DrawImage for Image and Document objects, stretched to the frame.
    ''' </summary>
    Private mImage As Image = Nothing
    Private mFillFrame As Boolean = False
    ''' <summary>
    ''' Its meaning depends on mType: a key of objPlans for plans, a key of objGrids for grids, a
    ''' "name (src_table)" label for thematic legends, a feature table name for sub-type legends, an
    ''' auto-text field for texts, and the file extension once OfficeFileName is set.
    ''' </summary>
    Private mObjName As String = String.Empty
    ''' <summary>
    ''' Denominator of the plan scale; with the default 5000 one millimetre of frame covers 5000 /
    ''' 1000 = 5 plan units.
    ''' </summary>
    Private mPlanScale As Integer = 5000
    ''' <summary>
    ''' Also depends on the type: thematic map index for legends, grid cell index in grid templates,
    ''' and the auto-text switch for texts (above -1 means on). For free plans 0 makes DrawPlan
    ''' follow the plan's current zoom, while other values keep the stored vertices.
    ''' </summary>
    Private mObjIndex As Integer = -1
    ''' <summary>
    ''' Set by the layout editor; when true Redraw draws a blue outline with corner handles instead
    ''' of the black frame.
    ''' </summary>
    Friend mSelected As Boolean = False
    ''' <summary>
    ''' Owning layout; its Type, GridName and GridIndex decide whether plans, texts and grids follow
    ''' the layout's current grid cell, and the members that read it expect it to be assigned.
    ''' </summary>
    Friend parent As unEdReportLayout = Nothing

    ''' <summary>
    ''' Starts with a 10 by 10 millimetre frame at the origin and a fresh polygon style; the graphic
    ''' object is left empty so plan members build it on first use from objPlans.
    ''' </summary>
    Public Sub New()
        mPosition.X = 0
        mPosition.Y = 0
        mSize = New Size(10, 10)

        mStyle = unEdGraphicObject.CreateNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)

        mGraphicObject = Nothing
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Changing the type only stores the value; the style, name and index already held are left as
    ''' they are and are read in the new type's way on the next draw.
    ''' </summary>
    Public Property Type() As enumLayoutObjectType
        Get
            Type = mType
        End Get

        Set(ByVal value As enumLayoutObjectType)
            mType = value
        End Set
    End Property

    ''' <summary>
    ''' Moving the frame does not touch the plan vertices; only Size, PlanScale and the zoom
    ''' properties change the visible plan area.
    ''' </summary>
    Public Property Position() As Point
        Get
            Position = mPosition
        End Get

        Set(ByVal value As Point)
            mPosition = value
        End Set
    End Property

    ''' <summary>
    ''' On a plan a new size re-couples size, scale and coordinates, so callers should set Type and
    ''' parent before Size.
    ''' </summary>
    Public Property Size() As Size
        Get
            Size = mSize
        End Get

        Set(ByVal value As Size)
            mSize = value
            If mType = enumLayoutObjectType.Plan Then
                ' In a grid-bound global template the grid cell fixes the coordinates, so the
                ' scale is derived instead: a cell 500 wide with a new width of 100 gives a scale
                ' of 1000 * 500 / 100 = 5000.
                If parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 Then
                    ChangeScaleBySizeKeepCoords()
                Else
                    ' Otherwise the top-left vertex stays and the bottom-right moves: scale 5000,
                    ' width 100 and height 60 place vertex 1 at vertex 0 plus 500 in X and minus
                    ' 300 in Y.
                    ChangeCoordsBySizeAndScale()
                End If
            End If
        End Set
    End Property

    Public Property ShowFrame() As Boolean
        Get
            ShowFrame = mShowFrame
        End Get

        Set(ByVal value As Boolean)
            mShowFrame = value
        End Set
    End Property

    Public Property FillFrame() As Boolean
        Get
            FillFrame = mFillFrame
        End Get

        Set(ByVal value As Boolean)
            mFillFrame = value
        End Set
    End Property

    ''' <summary>
    ''' A grid object only accepts region styles; any other style is replaced before it is stored.
    ''' </summary>
    Public Property Style() As IGraphicObjectStyle
        Get
            Style = mStyle
        End Get

        Set(ByVal value As IGraphicObjectStyle)
            mStyle = value
            If mType = enumLayoutObjectType.LayoutGrid AndAlso mStyle.FeatureType <> enumFeatureType.Region Then
                ' The replacement is a polygon style copied from the rect_style of the grid named
                ' by mObjName, so mObjName must be a key of unEdDeclare.objGrids at this point.
                mStyle = unEdGraphicObject.CreateNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
                mStyle.Copy(unEdDeclare.objGrids.Item(mObjName).rect_style)
                With CType(mStyle, IGraphicObjectRegionStyle)
                    ' The copy is then forced to a solid red fill using
                    ' unEdDeclare.TransparentAlphaValue as alpha, and DrawGrid paints the current
                    ' cell with it.
                    .Brush.Type = enumBrushType.SolidColor
                    .Brush.BackColor.SetColor(Color.Red)
                    .Brush.BackColor.Alpha = unEdDeclare.TransparentAlphaValue
                    .Brush.ForeColor = .Brush.BackColor
                End With
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning a graphic object replaces the plan's zoom vertices directly; Size and PlanScale
    ''' are not recalculated here.
    ''' </summary>
    Public Property GraphicObject() As IGraphicObject
        Get
            GraphicObject = mGraphicObject
        End Get

        Set(ByVal value As IGraphicObject)
            mGraphicObject = value
        End Set
    End Property

    ''' <summary>
    ''' Rendering happens once, when a non-empty path to an existing file is assigned; a missing
    ''' file or empty path only stores the text and leaves mImage as it was.
    ''' </summary>
    Public Property OfficeFileName() As String
        Get
            OfficeFileName = mDocName
        End Get

        Set(ByVal value As String)
            mDocName = value
            If mDocName.Length > 0 AndAlso My.Computer.FileSystem.FileExists(mDocName) Then
                Dim fi As FileInfo = New FileInfo(mDocName)
                ' The object name is overwritten with the extension, for example ".docx", and the
                ' extension is compared in lower case so ".XLSX" also selects the workbook
                ' renderer.
                mObjName = fi.Extension
                Select Case mObjName.ToLower
                    Case ".doc", ".docx"
                        SpireDocPrintToImage()
                    Case ".xls", ".xlsx", ".xlsm"
                        SpireXLSPrintToImage()
                    ' Other extensions leave mImage unchanged, and exceptions thrown by the
                    ' rendering libraries are not caught in this setter.
                    Case Else
                End Select
            End If
        End Set
    End Property

    Public Property Image() As System.Drawing.Image
        Get
            Image = mImage
        End Get

        Set(ByVal value As System.Drawing.Image)
            mImage = value
        End Set
    End Property

    ''' <summary>
    ''' Storing a name also triggers the work that name drives for the current type, so Type should
    ''' be set first.
    ''' </summary>
    Public Property ObjName() As String
        Get
            ObjName = mObjName
        End Get

        Set(ByVal value As String)
            mObjName = value
            If mType = enumLayoutObjectType.ThemaLegend Then
                ' The index is found by rebuilding the same "name (src_table)" labels that
                ' FillPropertyBag offers, so a name that matches no label gives -1; DrawLegend
                ' repeats this match on every draw.
                Dim mObjNameList As New List(Of Object)
                For i As Integer = 0 To objThematicMaps.Count - 1
                    mObjNameList.Add(String.Format("{0} ({1})", objThematicMaps.Item(i).name, objThematicMaps.Item(i).src_table))
                Next
                mObjIndex = mObjNameList.IndexOf(mObjName)
            ElseIf mType = enumLayoutObjectType.Text AndAlso parent IsNot Nothing Then
                ' For texts the shown value is refreshed at once when auto text is active, so the
                ' new field name takes effect before the next draw.
                If IsAutoText Then SetAutoText()
            ElseIf mType = enumLayoutObjectType.Plan Then
                ' For plans the zoom top-left is re-read from the newly named plan; a name missing
                ' from objPlans leaves the vertices as they were.
                SetGraphicObjectByPlanZoomRectangleAndFrameSize()
            End If
        End Set
    End Property

    ''' <summary>
    ''' For plans a new index first ensures the zoom box exists, and in a grid template it moves the
    ''' box onto the chosen grid cell.
    ''' </summary>
    Public Property ObjIndex() As Integer
        Get
            ObjIndex = mObjIndex
        End Get

        Set(ByVal value As Integer)
            mObjIndex = value
            If parent IsNot Nothing AndAlso mType = enumLayoutObjectType.Plan Then
                If mGraphicObject Is Nothing Then
                    SetGraphicObjectByPlanZoomRectangleAndFrameSize()
                End If
                If mGraphicObject IsNot Nothing AndAlso parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 Then
                    ' The cell's two corners are copied so the frame shows exactly that cell; the
                    ' index has to be a valid position in the grid list.
                    With unEdDeclare.objGrids(parent.GridName).grid(mObjIndex)
                        mGraphicObject.Vertex(0).X = .graphic_object.Vertex(0).X
                        mGraphicObject.Vertex(0).Y = .graphic_object.Vertex(0).Y
                        mGraphicObject.Vertex(1).X = .graphic_object.Vertex(1).X
                        mGraphicObject.Vertex(1).Y = .graphic_object.Vertex(1).Y
                    End With
                    ' Coordinates are kept and the frame size follows: a cell spanning 1000 by 600
                    ' at scale 5000 gives a 200 by 120 millimetre frame.
                    ChangeSizeByScaleKeepCoords()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' A new scale either resizes the frame, in grid templates where the cell fixes the
    ''' coordinates, or moves the bottom-right vertex; doubling 5000 to 10000 with width 100 moves
    ''' vertex 1 from 500 to 1000 units right of vertex 0.
    ''' </summary>
    Public Property PlanScale() As Integer
        Get
            PlanScale = mPlanScale
        End Get

        Set(ByVal value As Integer)
            mPlanScale = value
            If mType = enumLayoutObjectType.Plan Then
                If parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 Then
                    ChangeSizeByScaleKeepCoords()
                Else
                    ChangeCoordsBySizeAndScale()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns vertex 0 of the zoom box, building the box from objPlans when needed; non-plans and
    ''' unknown plan names give Nothing.
    ''' </summary>
    Friend Property ZoomLeftTop() As unEdPoint
        Get
            If mType = enumLayoutObjectType.Plan Then
                If mGraphicObject Is Nothing Then
                    SetGraphicObjectByPlanZoomRectangleAndFrameSize()
                End If
                If mGraphicObject IsNot Nothing Then
                    Return mGraphicObject.Vertexes(0)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As unEdPoint)
            If mType = enumLayoutObjectType.Plan Then
                If mGraphicObject Is Nothing Then
                    SetGraphicObjectByPlanZoomRectangleAndFrameSize()
                End If
                If mGraphicObject IsNot Nothing Then
                    ' Moving the top-left keeps size and scale, so the bottom-right is recomputed
                    ' and the box shifts as a whole.
                    mGraphicObject.Vertexes(0).X = value.X
                    mGraphicObject.Vertexes(0).Y = value.Y

                    ChangeCoordsBySizeAndScale()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns vertex 1 of the zoom box, with the same lazy creation and Nothing results as
    ''' ZoomLeftTop.
    ''' </summary>
    Friend Property ZoomRightBottom() As unEdPoint
        Get
            If mType = enumLayoutObjectType.Plan Then
                If mGraphicObject Is Nothing Then
                    SetGraphicObjectByPlanZoomRectangleAndFrameSize()
                End If
                If mGraphicObject IsNot Nothing Then
                    Return mGraphicObject.Vertexes(1)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As unEdPoint)
            If mType = enumLayoutObjectType.Plan Then
                If mGraphicObject Is Nothing Then
                    SetGraphicObjectByPlanZoomRectangleAndFrameSize()
                End If
                If mGraphicObject IsNot Nothing Then
                    mGraphicObject.Vertexes(1).X = value.X
                    mGraphicObject.Vertexes(1).Y = value.Y

                    ' False keeps the bottom-right and recomputes the top-left: vertex 1 at (1500,
                    ' 700) with scale 5000 and size 100 by 60 puts vertex 0 at (1000, 1000).
                    ChangeCoordsBySizeAndScale(False)
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Reading the name also writes the layout's GridIndex into mObjIndex, with a negative index
    ''' read as the first cell; outside grid templates it is empty.
    ''' </summary>
    Friend Property GridRectName() As String
        Get
            If mType = enumLayoutObjectType.Plan AndAlso parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 Then
                mObjIndex = parent.GridIndex
                If mObjIndex < 0 Then mObjIndex = 0
                Return unEdDeclare.objGrids(parent.GridName).grid(mObjIndex).name
            Else
                Return String.Empty
            End If
        End Get

        Set(ByVal value As String)
            ' The value is looked up among the cell names of the layout's grid, and an unknown
            ' name selects the first cell.
            If mType = enumLayoutObjectType.Plan AndAlso parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 Then
                Dim mObjNameList As New List(Of Object)
                For i As Integer = 0 To unEdDeclare.objGrids(parent.GridName).grid.Count - 1
                    mObjNameList.Add(unEdDeclare.objGrids(parent.GridName).grid(i).name)
                Next
                mObjIndex = mObjNameList.IndexOf(value)
                If mObjIndex < 0 Then mObjIndex = 0
                ' The index goes to parent.GridIndex, the value that the plan, grid and auto-text
                ' members of this class read when they draw, so it selects the cell for the whole
                ' layout.
                parent.GridIndex = mObjIndex
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter asks the style for a font with factor 0.01; when that gives nothing it builds a
    ''' pixel font from the stored name, size and style flags.
    ''' </summary>
    Friend Property TextFont() As Drawing.Font
        Get
            With CType(mStyle, IGraphicObjectTextStyle)
                Dim f As Drawing.Font = .Font.GetFont(0.01)
                If IsNothing(f) Then
                    Dim fs As FontStyle = FontStyle.Regular
                    If .Font.Bold Then fs = fs Or FontStyle.Bold
                    If .Font.Italic Then fs = fs Or FontStyle.Italic
                    If .Font.Strikeout Then fs = fs Or FontStyle.Strikeout
                    If .Font.Underline Then fs = fs Or FontStyle.Underline

                    ' Bold, Italic, Strikeout and Underline are OR-ed into one FontStyle, so any
                    ' mix of the four flags survives.
                    f = New Drawing.Font(.Font.Name, .Font.Size, fs, GraphicsUnit.Pixel)
                End If

                TextFont = f
            End With
        End Get
        Set(ByVal value As Drawing.Font)
            ' Only the name, the four style flags and Size are copied; the unit of the incoming
            ' font is not stored.
            With CType(mStyle, IGraphicObjectTextStyle)
                .Font.Name = value.Name
                .Font.Bold = value.Bold
                .Font.Italic = value.Italic
                .Font.Strikeout = value.Strikeout
                .Font.Underline = value.Underline
                .Font.Size = value.Size
            End With
        End Set
    End Property

    Friend Property TextColor() As Color
        Get
            With CType(mStyle, IGraphicObjectTextStyle)
                ' The stored colour parts are recombined into one ARGB colour for the property
                ' grid.
                TextColor = Color.FromArgb(.Font.Color.Alpha, .Font.Color.Red, .Font.Color.Green, .Font.Color.Blue)
            End With
        End Get
        Set(ByVal value As Color)
            With CType(mStyle, IGraphicObjectTextStyle)
                SetValueOfColor(value, .Font.Color)
            End With
        End Set
    End Property

    ''' <summary>
    ''' Auto text is on only in a grid-bound global template with an index above -1 and a non-empty
    ''' field name; parent must be set.
    ''' </summary>
    Friend Property IsAutoText() As Boolean
        Get
            If parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 AndAlso mObjIndex > -1 AndAlso mObjName.Length > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Turning it off clears both index and name, which is what the getter tests.
            If Not value Then
                mObjIndex = -1
                mObjName = String.Empty
            Else
                If parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 Then
                    Dim auto_text_names() As String = {"name", "description", "lhx", "lhy", "pdx", "pdy"}
                    ' Turning it on keeps the current field when it is one of the six keys and
                    ' otherwise starts with "name"; outside grid templates nothing changes.
                    If mObjName.Length <= 0 OrElse Not auto_text_names.Contains(mObjName) Then
                        mObjName = "name"
                    End If
                    mObjIndex = parent.GridIndex
                End If
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Builds or refreshes the zoom box from the plan named by mObjName and does nothing when that
    ''' name is not a key of objPlans.
    ''' </summary>
    Private Sub SetGraphicObjectByPlanZoomRectangleAndFrameSize()
        If objPlans.Count > 0 AndAlso objPlans.ContainsKey(mObjName) Then
            If mGraphicObject Is Nothing Then
                ' The starting vertices are overwritten at once: vertex 0 below, and vertex 1 by
                ' ChangeCoordsBySizeAndScale.
                Dim vertexes() As unEdPoint = {New unEdPoint(0d, 100d, 0d), New unEdPoint(100d, 0d, 0d)}
                mGraphicObject = New clsGraphicObject(enumGraphicObjectType.BOX, vertexes)
            End If

            ' The canvas zoom rectangle is divided by 100, so a Left of 123456 becomes a plan X of
            ' 1234.56; DrawPlan multiplies by 100 again.
            mGraphicObject.Vertexes(0).X = objPlans.Item(mObjName).Canvas.ZoomRect.Left / 100d
            mGraphicObject.Vertexes(0).Y = objPlans.Item(mObjName).Canvas.ZoomRect.Top / 100d

            ' Only the plan's top-left is taken; the extent comes from the frame size and
            ' mPlanScale, not from the plan's own zoom width.
            ChangeCoordsBySizeAndScale()
        End If
    End Sub

    ''' <summary>
    ''' Inverse of ChangeCoordsBySizeAndScale: a span of 500 at scale 5000 gives 1000 * 500 / 5000 =
    ''' 100. Abs makes the vertex order irrelevant, and the result is rounded into integer fields,
    ''' so a span of 333 gives 66.6 and then 67.
    ''' </summary>
    Private Sub ChangeSizeByScaleKeepCoords()
        If mGraphicObject IsNot Nothing Then
            mSize.Width = 1000 * Math.Abs((mGraphicObject.Vertex(0).X - mGraphicObject.Vertex(1).X) / mPlanScale)
            mSize.Height = 1000 * Math.Abs((mGraphicObject.Vertex(0).Y - mGraphicObject.Vertex(1).Y) / mPlanScale)
        End If
    End Sub

    ''' <summary>
    ''' The scale comes from the horizontal span and width only, and the height is then recomputed
    ''' to match: a span of 500 by 300 with width 50 gives scale 10000 and height 1000 * 300 / 10000
    ''' = 30.
    ''' </summary>
    Private Sub ChangeScaleBySizeKeepCoords()
        If mGraphicObject IsNot Nothing Then
            mPlanScale = 1000 * (mGraphicObject.Vertexes(1).X - mGraphicObject.Vertexes(0).X) / mSize.Width

            ChangeSizeByScaleKeepCoords()
        End If
    End Sub

    ''' <summary>
    ''' The bottom-right Y is the top-left Y minus the height span, so plan Y grows upward while
    ''' layout Y grows downward; the optional flag chooses which corner is kept.
    ''' </summary>
    Private Sub ChangeCoordsBySizeAndScale(Optional ByVal ChangeRightBottom As Boolean = True)
        If mGraphicObject IsNot Nothing Then
            If ChangeRightBottom Then
                ' Example: vertex 0 at (1000, 2000), scale 2000 and size 150 by 100 give vertex 1
                ' at (1300, 1800).
                mGraphicObject.Vertexes(1).X = mGraphicObject.Vertexes(0).X + (mPlanScale * mSize.Width) / 1000
                mGraphicObject.Vertexes(1).Y = mGraphicObject.Vertexes(0).Y - (mPlanScale * mSize.Height) / 1000
            Else
                mGraphicObject.Vertexes(0).X = mGraphicObject.Vertexes(1).X - (mPlanScale * mSize.Width) / 1000
                mGraphicObject.Vertexes(0).Y = mGraphicObject.Vertexes(1).Y + (mPlanScale * mSize.Height) / 1000
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the frame background, then the type-specific content, then the outline or selection
    ''' handles on top; start and NoPixelsInMM convert millimetres to device pixels, and errors are
    ''' logged, not rethrown.
    ''' </summary>
    Public Sub Redraw(ByVal hDc As Graphics, ByVal start As Point, ByVal NoPixelsInMM As Double, Optional ByVal bPrintPlot As Boolean = False)
        Try
            Dim rect As Rectangle
            ' Example: start (20, 30), position (10, 5), size 100 by 50 and 4 pixels per
            ' millimetre give the pixel rectangle from (60, 50) to (460, 250).
            rect = Rectangle.FromLTRB(start.X + (mPosition.X * NoPixelsInMM), _
                    start.Y + (mPosition.Y * NoPixelsInMM), _
                    start.X + ((mPosition.X + mSize.Width) * NoPixelsInMM), _
                    start.Y + ((mPosition.Y + mSize.Height) * NoPixelsInMM))
            ' White fill happens only when both the frame and the fill flag are on, so legends and
            ' text can cover the map behind them.
            If mShowFrame AndAlso mFillFrame Then hDc.FillRectangle(Brushes.White, rect)

            Select Case mType
                Case enumLayoutObjectType.Plan
                    DrawPlan(hDc, start, NoPixelsInMM, bPrintPlot)
                Case enumLayoutObjectType.ThemaLegend
                    DrawLegend(hDc, start, NoPixelsInMM, bPrintPlot)
                Case enumLayoutObjectType.SubTypeLegend
                    DrawSubTypeLegend(hDc, start, NoPixelsInMM, bPrintPlot)
                Case enumLayoutObjectType.LayoutGrid
                    DrawGrid(hDc, start, NoPixelsInMM)
                Case enumLayoutObjectType.Text
                    DrawText(hDc, start, NoPixelsInMM)
                Case enumLayoutObjectType.Image, enumLayoutObjectType.Document
                    DrawImage(hDc, start, NoPixelsInMM)
                Case enumLayoutObjectType.Empty
            End Select

            ' Selection takes precedence, so a selected object shows blue handles instead of its
            ' black frame.
            If mSelected Then
                DrawSelectedRect(hDc, start, NoPixelsInMM, rect)
            ElseIf mShowFrame Then
                hDc.DrawRectangle(Pens.Black, rect)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:Redraw", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' The point must be in layout millimetres like Position, because no start offset or pixel
    ''' factor is applied; on an error the result stays False.
    ''' </summary>
    Public Function IsInsideRectangle(ByVal check_point As Point) As Boolean
        IsInsideRectangle = False

        Try
            Dim rect As Rectangle = Rectangle.FromLTRB(mPosition.X, mPosition.Y, mPosition.X + mSize.Width, mPosition.Y + mSize.Height)
            Using reg As Region = New Region(rect)
                IsInsideRectangle = reg.IsVisible(check_point)
            End Using
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:IsInsideRectangle", ex, "", "unEd")
        End Try
    End Function

    ''' <summary>
    ''' The caller must pass an array with at least five elements; they are filled clockwise from
    ''' the top-left in pixels, and the fifth repeats the first so the outline closes.
    ''' </summary>
    Public Sub GetDrawingPoints(ByVal start As Point, ByVal NoPixelsInMM As Double, ByRef DrawingPoints() As Point)
        Try
            DrawingPoints(0).X = start.X + mPosition.X * NoPixelsInMM
            DrawingPoints(0).Y = start.Y + mPosition.Y * NoPixelsInMM
            DrawingPoints(1).X = start.X + (mPosition.X + mSize.Width) * NoPixelsInMM
            DrawingPoints(1).Y = start.Y + mPosition.Y * NoPixelsInMM
            DrawingPoints(2).X = start.X + (mPosition.X + mSize.Width) * NoPixelsInMM
            DrawingPoints(2).Y = start.Y + (mPosition.Y + mSize.Height) * NoPixelsInMM
            DrawingPoints(3).X = start.X + mPosition.X * NoPixelsInMM
            DrawingPoints(3).Y = start.Y + (mPosition.Y + mSize.Height) * NoPixelsInMM
            DrawingPoints(4) = DrawingPoints(0)
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:GetDrawingPoints", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of GetDrawingPoints, using only the opposite corners 0 and 2: start (10, 10), 4
    ''' pixels per millimetre, point 0 at (50, 30) and point 2 at (450, 230) give position (10, 5)
    ''' and size 100 by 50.
    ''' </summary>
    Public Sub UpdateShape(ByVal start As Point, ByVal NoPixelsInMM As Double, ByVal DrawingPoints() As Point)
        Try
            mPosition.X = (DrawingPoints(0).X - start.X) / NoPixelsInMM
            mPosition.Y = (DrawingPoints(0).Y - start.Y) / NoPixelsInMM
            mSize.Width = (DrawingPoints(2).X - start.X) / NoPixelsInMM - mPosition.X
            mSize.Height = (DrawingPoints(2).Y - start.Y) / NoPixelsInMM - mPosition.Y
            ' Assigning through the Size property instead of the field reruns its plan logic, so
            ' an edited frame also moves the zoom vertices or the scale.
            Size = mSize
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:UpdateShape", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Renders every page of the Word document but keeps only the first image; the document object
    ''' is disposed while the kept image stays in use.
    ''' </summary>
    Private Sub SpireDocPrintToImage()
        'Instance of a MS Office document.
        Dim file As New SpireDoc.Document()

        'Load a document.
        file.LoadFromFile(mDocName)

        'Render the pages to images.
        Dim images As Image() = file.SaveToImages(SpireDoc.Documents.ImageType.Bitmap)
        ' The array is indexed without a count check, so a document that renders to no page makes
        ' this line throw.
        mImage = images(0)

        'Dispose resources.
        file.Dispose()
    End Sub

    ''' <summary>
    ''' Renders only the first worksheet, over the range from its first row and column to its last
    ''' data row and column.
    ''' </summary>
    Private Sub SpireXLSPrintToImage()
        'Instance of a MS Office document.
        Dim file As New SpireXLS.Workbook()

        'Load a document.
        file.LoadFromFile(mDocName)

        Dim sheet As SpireXLS.Worksheet = file.Worksheets(0)
        mImage = sheet.ToImage(sheet.FirstRow, sheet.FirstColumn, sheet.LastDataRow, sheet.LastDataColumn)

        'Dispose resources.
        file.Dispose()
    End Sub

    ''' <summary>
    ''' Tries the three ProgIDs in order and hands the document to the routine for the first one
    ''' that is registered; it returns the path of the produced image file, or an empty string when
    ''' none is registered or an error is logged.
    ''' </summary>
    Private Function PDFCreatorPrintToImage() As String
        Dim FileName As String = String.Empty

        Try
            Dim pdf_creator_type As System.Type
            Dim cls_type As String = "PDFCreator.clsPDFCreator"
            pdf_creator_type = System.Type.GetTypeFromProgID(cls_type)
            If pdf_creator_type IsNot Nothing Then
                FileName = PDFCreatorPrintToImage_VersionsUpTo173(pdf_creator_type)
            Else
                cls_type = "PDFCreatorBeta.PDFCreatorObj"
                pdf_creator_type = System.Type.GetTypeFromProgID(cls_type)
                If pdf_creator_type IsNot Nothing Then
                    FileName = PDFCreatorPrintToImage_VersionsFrom190(pdf_creator_type)
                Else
                    cls_type = "PDFCreator.PDFCreatorObj"
                    pdf_creator_type = System.Type.GetTypeFromProgID(cls_type)
                    If pdf_creator_type IsNot Nothing Then
                        FileName = PDFCreatorPrintToImage_VersionsFrom200(pdf_creator_type)
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:PDFCreatorPrintToImage", ex, "", "unEd")
        End Try

        Return FileName
    End Function

    ''' <summary>
    ''' The ordinal of a member is what the COM options object receives as autosave format, so BMP
    ''' is passed as 3 and the order of the members must stay as it is.
    ''' </summary>
    Private Enum enumPDFCreatorUpTo173FileType
        PDF
        PNG
        JPEG
        BMP
        PCX
        TIFF
    End Enum

    ''' <summary>
    ''' Prints mDocName through the COM component's virtual printer with autosave into the temp
    ''' folder as a 300 dpi bitmap and returns that bitmap's path, or an empty string when the
    ''' component cannot start or the file is not printable.
    ''' </summary>
    Private Function PDFCreatorPrintToImage_VersionsUpTo173(ByVal pdf_creator_type As System.Type) As String
        PDFCreatorPrintToImage_VersionsUpTo173 = String.Empty

        Dim objPDFCreator As Object = Nothing
        Dim objPDFCreatorOptions As Object = Nothing
        Try
            objPDFCreator = Activator.CreateInstance(pdf_creator_type)

            If objPDFCreator IsNot Nothing Then
                'Start PDFCreator if it is not running
                If objPDFCreator.cStart("/NoProcessingAtStartup") Then
                    'If we print directly to the printer, we check if we can print directly ...
                    If objPDFCreator.cIsPrintable(mDocName) Then
                        objPDFCreatorOptions = Activator.CreateInstance(System.Type.GetTypeFromProgID("PDFCreator.clsPDFCreatorOptions"))
                        objPDFCreatorOptions = objPDFCreator.cOptions

                        Dim curDefPrinter As String

                        ' Autosave without a dialog into the temp folder; the file name is the
                        ' month, day, hour, minute and second concatenated without padding or
                        ' separators.
                        objPDFCreatorOptions.UseAutosave = 1
                        objPDFCreatorOptions.UseAutosaveDirectory = 1
                        objPDFCreatorOptions.AutosaveDirectory = My.Computer.FileSystem.SpecialDirectories.Temp
                        objPDFCreatorOptions.AutosaveFormat = enumPDFCreatorUpTo173FileType.BMP
                        objPDFCreatorOptions.BMPResolution = 300
                        objPDFCreatorOptions.AutosaveFilename = String.Format("{0}{1}{2}{3}{4}", _
                                                                Now.Month, _
                                                                Now.Day, _
                                                                Now.Hour, _
                                                                Now.Minute, _
                                                                Now.Second)

                        ' The user's default printer is remembered here so it can be restored
                        ' after the job.
                        curDefPrinter = objPDFCreator.cDefaultPrinter

                        'Now set all settings (you could set only the changed options, but this way is easier ...)
                        objPDFCreator.cOptions = objPDFCreatorOptions
                        objPDFCreator.cClearCache() 'Recommended, because the "old" ini file is used if not.

                        'Set always PDFCreator as default printer
                        objPDFCreator.cDefaultPrinter = "PDFCreator"
                        objPDFCreator.cPrintFile(mDocName)

                        ' The first loop waits until exactly one job is queued; clearing
                        ' cPrinterStop then lets it run, the second loop waits until the queue is
                        ' empty, and the printer is stopped again. DoEvents keeps the UI thread
                        ' pumping between the 100 ms sleeps.
                        While objPDFCreator.cCountOfPrintjobs <> 1
                            'wait for PDFCreator
                            System.Windows.Forms.Application.DoEvents()
                            System.Threading.Thread.Sleep(100)
                        End While

                        objPDFCreator.cPrinterStop = False
                        While objPDFCreator.cCountOfPrintjobs <> 0
                            'wait for PDFCreator
                            System.Windows.Forms.Application.DoEvents()
                            System.Threading.Thread.Sleep(100)
                        End While
                        objPDFCreator.cPrinterStop = True

                        objPDFCreator.cDefaultPrinter = curDefPrinter

                        ' The path is rebuilt from the autosave folder and name, and ".bmp" is
                        ' appended because the name option carries no extension.
                        PDFCreatorPrintToImage_VersionsUpTo173 = My.Computer.FileSystem.CombinePath(objPDFCreatorOptions.AutosaveDirectory, objPDFCreatorOptions.AutosaveFilename)
                        PDFCreatorPrintToImage_VersionsUpTo173 = PDFCreatorPrintToImage_VersionsUpTo173 & ".bmp"
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:PDFCreatorPrintToImage_VersionsUpTo173", ex, "", "unEd")
        Finally
            ' The component is always closed and awaited before its COM references are released in
            ' full, including after an exception.
            If objPDFCreator IsNot Nothing Then
                objPDFCreator.cClose()

                While objPDFCreator.cProgramIsRunning
                    'wait for PDFCreator
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(100)
                End While

                If Marshal.IsComObject(objPDFCreatorOptions) Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objPDFCreatorOptions)
                End If
                If Marshal.IsComObject(objPDFCreator) Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objPDFCreator)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works only when no instance of the component is already running: the job queue is
    ''' initialised before printing so the print job lands in it, the first job is converted to a
    ''' 150 dpi, 24-bit, quality 100 JPEG in the temp folder, and the path is returned only if the
    ''' job reports finished and successful.
    ''' </summary>
    Private Function PDFCreatorPrintToImage_VersionsFrom190(ByVal pdf_creator_type As System.Type) As String
        PDFCreatorPrintToImage_VersionsFrom190 = String.Empty

        Dim objPDFCreator As Object = Nothing
        Dim jq As Object = Nothing
        Try
            objPDFCreator = Activator.CreateInstance(pdf_creator_type)

            If objPDFCreator IsNot Nothing Then
                'Continue only if PDFCreator is not running
                If Not objPDFCreator.IsInstanceRunning Then
                    Dim FileName As String
                    Dim cls_type As System.Type

                    cls_type = System.Type.GetTypeFromProgID("PDFCreatorBeta.JobQueue")
                    If cls_type IsNot Nothing Then
                        jq = Activator.CreateInstance(cls_type)

                        jq.Initialize()
                        ' Milliseconds are part of the generated name, so two calls in the same
                        ' second get different files.
                        FileName = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, String.Format("{0}{1}{2}{3}{4}{5}.Jpeg", _
                                                                                                                                    Now.Month, _
                                                                                                                                    Now.Day, _
                                                                                                                                    Now.Hour, _
                                                                                                                                    Now.Minute, _
                                                                                                                                    Now.Second, _
                                                                                                                                    Now.Millisecond))

                        objPDFCreator.PrintFile(mDocName)

                        ' When WaitForJob(10) returns false no conversion happens and the empty
                        ' result stands.
                        If jq.WaitForJob(10) Then
                            ' Get the first Job in the Queue
                            Dim oJob As Object = jq.NextJob

                            If oJob IsNot Nothing Then
                                oJob.SetProfileByGuid("JpegGuid")
                                oJob.SetProfileSetting("OpenViewer", "false")
                                oJob.SetProfileSetting("OutputFormat", "Jpeg")
                                oJob.SetProfileSetting("ShowProgress", "false")
                                oJob.SetProfileSetting("JpegSettings.Dpi", "150")
                                oJob.SetProfileSetting("JpegSettings.Color", "Color24Bit")
                                oJob.SetProfileSetting("JpegSettings.Quality", "100")
                                oJob.ConvertTo(FileName)

                                If oJob.IsFinished AndAlso oJob.IsSuccessful Then
                                    PDFCreatorPrintToImage_VersionsFrom190 = FileName
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:PDFCreatorPrintToImage_VersionsFrom190", ex, "", "unEd")
        Finally
            ' The job queue is released through its own ReleaseCom before its wrapper is released,
            ' then the method waits until the component instance stops running.
            If jq IsNot Nothing Then jq.ReleaseCom()
            If jq IsNot Nothing AndAlso Marshal.IsComObject(jq) Then
                Marshal.FinalReleaseComObject(jq)
            End If

            If objPDFCreator IsNot Nothing Then
                While objPDFCreator.IsInstanceRunning
                    'wait for PDFCreator
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(100)
                End While
                If Marshal.IsComObject(objPDFCreator) Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objPDFCreator)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the routine above, against the other ProgIDs; the file gets a ".jpg" extension,
    ''' and the OpenViewer setting is not sent.
    ''' </summary>
    Private Function PDFCreatorPrintToImage_VersionsFrom200(ByVal pdf_creator_type As System.Type) As String
        PDFCreatorPrintToImage_VersionsFrom200 = String.Empty

        Dim objPDFCreator As Object = Nothing
        Dim jq As Object = Nothing
        Try
            objPDFCreator = Activator.CreateInstance(pdf_creator_type)

            If objPDFCreator IsNot Nothing Then
                'Continue only if PDFCreator is not running
                If Not objPDFCreator.IsInstanceRunning Then
                    Dim FileName As String
                    Dim cls_type As System.Type

                    cls_type = System.Type.GetTypeFromProgID("PDFCreator.JobQueue")
                    If cls_type IsNot Nothing Then
                        jq = Activator.CreateInstance(cls_type)

                        jq.Initialize()
                        FileName = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, String.Format("{0}{1}{2}{3}{4}{5}.jpg", _
                                                                                                                                    Now.Month, _
                                                                                                                                    Now.Day, _
                                                                                                                                    Now.Hour, _
                                                                                                                                    Now.Minute, _
                                                                                                                                    Now.Second, _
                                                                                                                                    Now.Millisecond))

                        ' just print the doc without showing the 'save as' dialog.
                        objPDFCreator.PrintFile(mDocName)

                        If jq.WaitForJob(10) Then
                            ' Get the first Job in the Queue
                            Dim oJob As Object = jq.NextJob

                            If oJob IsNot Nothing Then
                                oJob.SetProfileByGuid("JpegGuid")
                                oJob.SetProfileSetting("OutputFormat", "Jpeg")
                                oJob.SetProfileSetting("ShowProgress", "false")
                                oJob.SetProfileSetting("JpegSettings.Dpi", "150")
                                oJob.SetProfileSetting("JpegSettings.Color", "Color24Bit")
                                oJob.SetProfileSetting("JpegSettings.Quality", "100")
                                oJob.ConvertTo(FileName)

                                If oJob.IsFinished AndAlso oJob.IsSuccessful Then
                                    PDFCreatorPrintToImage_VersionsFrom200 = FileName
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:PDFCreatorPrintToImage_VersionsFrom200", ex, "", "unEd")
        Finally
            If jq IsNot Nothing Then jq.ReleaseCom()
            If jq IsNot Nothing AndAlso Marshal.IsComObject(jq) Then
                Marshal.FinalReleaseComObject(jq)
            End If
            If objPDFCreator IsNot Nothing Then
                While objPDFCreator.IsInstanceRunning
                    'wait for PDFCreator
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(100)
                End While
                If Marshal.IsComObject(objPDFCreator) Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objPDFCreator)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Outlines the frame in blue and fills a 4 by 4 pixel square centred on each corner, so a
    ''' frame drawn at (60, 50) gets a handle from (58, 48) to (62, 52).
    ''' </summary>
    Private Sub DrawSelectedRect(ByVal hDc As Graphics, ByVal start As Point, ByVal NoPixelsInMM As Double, ByVal rect As Rectangle)
        Dim mPoint As Point

        Try
            hDc.DrawRectangle(Pens.Blue, rect)

            mPoint.X = start.X + (mPosition.X * NoPixelsInMM)
            mPoint.Y = start.Y + (mPosition.Y * NoPixelsInMM)
            rect = Rectangle.FromLTRB(mPoint.X - 2, mPoint.Y - 2, mPoint.X + 2, mPoint.Y + 2)
            hDc.FillRectangle(Brushes.Blue, rect)

            mPoint.X = start.X + ((mPosition.X + mSize.Width) * NoPixelsInMM)
            mPoint.Y = start.Y + (mPosition.Y * NoPixelsInMM)
            rect = Rectangle.FromLTRB(mPoint.X - 2, mPoint.Y - 2, mPoint.X + 2, mPoint.Y + 2)
            hDc.FillRectangle(Brushes.Blue, rect)

            mPoint.X = start.X + ((mPosition.X + mSize.Width) * NoPixelsInMM)
            mPoint.Y = start.Y + ((mPosition.Y + mSize.Height) * NoPixelsInMM)
            rect = Rectangle.FromLTRB(mPoint.X - 2, mPoint.Y - 2, mPoint.X + 2, mPoint.Y + 2)
            hDc.FillRectangle(Brushes.Blue, rect)

            mPoint.X = start.X + (mPosition.X * NoPixelsInMM)
            mPoint.Y = start.Y + ((mPosition.Y + mSize.Height) * NoPixelsInMM)
            rect = Rectangle.FromLTRB(mPoint.X - 2, mPoint.Y - 2, mPoint.X + 2, mPoint.Y + 2)
            hDc.FillRectangle(Brushes.Blue, rect)
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:DrawSelected", ex, "", "unEd")
        End Try
    End Sub

#Region "Redraw Items"
    ''' <summary>
    ''' Draws the named plan into the frame through a temporary canvas that takes the plan's tables
    ''' and scale rate but uses this object's own zoom box, and nothing is drawn when the plan name
    ''' is not in objPlans.
    ''' </summary>
    Private Sub DrawPlan(ByVal hDc As Graphics, ByVal start As Point, ByVal NoPixelsInMM As Double, Optional ByVal bPrintPlot As Boolean = False)
        Try
            If objPlans.Count > 0 AndAlso objPlans.ContainsKey(mObjName) Then
                Dim objCanvas As New unEdCanvas

                objCanvas.Tables = objPlans.Item(mObjName).Canvas.Tables
                objCanvas.ScaleRate = objPlans.Item(mObjName).Canvas.ScaleRate
                If mGraphicObject Is Nothing Then
                    SetGraphicObjectByPlanZoomRectangleAndFrameSize()
                End If
                If mGraphicObject IsNot Nothing Then
                    ' In a grid template the layout's current cell is copied on every draw, with a
                    ' negative index read as the first cell, so the frame always shows the
                    ' selected cell.
                    If parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 Then
                        mObjIndex = parent.GridIndex
                        If mObjIndex < 0 Then mObjIndex = 0
                        With unEdDeclare.objGrids(parent.GridName).grid(mObjIndex)
                            mGraphicObject.Vertex(0).X = .graphic_object.Vertex(0).X
                            mGraphicObject.Vertex(0).Y = .graphic_object.Vertex(0).Y
                            mGraphicObject.Vertex(1).X = .graphic_object.Vertex(1).X
                            mGraphicObject.Vertex(1).Y = .graphic_object.Vertex(1).Y
                        End With
                    ElseIf mObjIndex = 0 Then
                        SetGraphicObjectByPlanZoomRectangleAndFrameSize()
                    End If

                    ' Plan coordinates go back to the canvas's hundredths, so a vertex X of
                    ' 1234.56 becomes 123456.
                    Dim rect As Rectangle = Rectangle.FromLTRB(100d * mGraphicObject.Vertex(0).X, _
                                                               100d * mGraphicObject.Vertex(0).Y, _
                                                               100d * mGraphicObject.Vertex(1).X, _
                                                               100d * mGraphicObject.Vertex(1).Y)

                    ' The frame size is recomputed from the zoom span on each draw, so drawing
                    ' itself can change Size; a span of 500 by 300 at scale 5000 gives 100 by 60.
                    mSize.Width = 1000 * Math.Abs((mGraphicObject.Vertex(0).X - mGraphicObject.Vertex(1).X) / mPlanScale)
                    mSize.Height = 1000 * Math.Abs((mGraphicObject.Vertex(0).Y - mGraphicObject.Vertex(1).Y) / mPlanScale)
                    objCanvas.ZoomRect = rect
                End If

                ' The canvas origin is the frame's top-left in pixels, and the canvas is given the
                ' frame's pixel width and height.
                Dim mPoint As Point = mPosition
                mPoint.X = start.X + mPosition.X * NoPixelsInMM
                mPoint.Y = start.Y + mPosition.Y * NoPixelsInMM

                objCanvas.MarginXY = mPoint
                objCanvas.Redraw(mSize.Width * NoPixelsInMM, mSize.Height * NoPixelsInMM, 0, hDc, bPrintPlot)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:DrawPlan", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Draws the grid named by mObjName in a temporary canvas zoomed to the whole grid, and in grid
    ''' templates it overlays the current cell in mStyle.
    ''' </summary>
    Private Sub DrawGrid(ByVal hDc As Graphics, ByVal start As Point, ByVal NoPixelsInMM As Double)
        Try
            If mObjName.Length > 0 AndAlso objGrids.Count > 0 AndAlso objGrids.ContainsKey(mObjName) Then
                Dim objCanvas As New unEdCanvas
                Dim mRect As Rectangle
                Dim mPoint As Point

                objCanvas.TableAdd(mObjName, True, False, False, False, False, "")
                mPoint = mPosition
                mPoint.X = start.X + mPosition.X * NoPixelsInMM
                mPoint.Y = start.Y + mPosition.Y * NoPixelsInMM
                objCanvas.MarginXY = mPoint

                ' ZoomAll fills mRect with the extent of the grid table; a hundredth of each side
                ' is taken and truncated into Point fields.
                ZoomAll(objCanvas.Tables, mRect)
                mPoint.X = Math.Abs(mRect.Left - mRect.Right) / 100d
                mPoint.Y = Math.Abs(mRect.Top - mRect.Bottom) / 100d
                ' The same margin, the shorter of the two values, is passed for all four sides: an
                ' extent of 20000 by 10000 gives 200 and 100, so 100 is used with negative signs
                ' for left and top.
                If mPoint.X > mPoint.Y Then
                    ChangeZoomByValue(-1 * mPoint.Y, -1 * mPoint.Y, mPoint.Y, mPoint.Y, mRect)
                Else
                    ChangeZoomByValue(-1 * mPoint.X, -1 * mPoint.X, mPoint.X, mPoint.X, mRect)
                End If

                objCanvas.ZoomRect = mRect

                objCanvas.Redraw(mSize.Width * NoPixelsInMM, mSize.Height * NoPixelsInMM, 0, hDc, False)

                ' The highlight uses the cell at the layout's GridIndex and the red translucent
                ' style that the Style setter forces for grids.
                If parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 Then
                    mObjIndex = parent.GridIndex
                    If mObjIndex < 0 Then mObjIndex = 0
                    Dim f As IFeature = New clsFeature(unEdDeclare.objGrids(parent.GridName).grid(mObjIndex).graphic_object)
                    f.Style = mStyle

                    Dim rect As Rectangle = Rectangle.FromLTRB(objCanvas.MarginXY.X, _
                                                               objCanvas.MarginXY.Y, _
                                                               objCanvas.MarginXY.X + mSize.Width * NoPixelsInMM, _
                                                               objCanvas.MarginXY.Y + mSize.Height * NoPixelsInMM)
                    unEdGraphicObject.RedrawFeature(hDc, f, objCanvas.ZoomRect, _
                                                    objCanvas.MarginXY, objCanvas.ScaleRate, _
                                                    1000, NoPixelsInMM, _
                                                    False, False, Nothing, False)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:DrawGrid", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the thematic map whose "name (src_table)" label equals mObjName on every draw, then
    ''' draws a title line followed by one row per range, each with a symbol swatch and its
    ''' description.
    ''' </summary>
    Private Sub DrawLegend(ByVal hDc As Graphics, ByVal start As Point, ByVal NoPixelsInMM As Double, Optional ByVal bPrintPlot As Boolean = False)
        Try
            If mObjName.Length > 0 AndAlso objThematicMaps.Count > 0 Then
                mObjIndex = -1
                For i As Integer = 0 To objThematicMaps.Count - 1
                    Dim s As String = String.Format("{0} ({1})", objThematicMaps.Item(i).name, objThematicMaps.Item(i).src_table)
                    If String.Equals(s, mObjName) Then
                        mObjIndex = i
                    End If
                Next
                ' The last matching label wins, and no match leaves the legend blank.
                If mObjIndex < 0 Then Exit Sub

                If objThematicMaps.Item(mObjIndex).RangeArray.Count > 0 Then
                    Dim lb_d As Integer = 0
                    Dim lb_f As Drawing.Font = Nothing
                    Dim lb_b As Drawing.Brush = Nothing

                    With CType(mStyle, IGraphicObjectTextStyle)
                        ' The row height starts as the font size in pixels and is then raised by
                        ' half, rounded to an integer: size 4 at 3.78 pixels per millimetre gives
                        ' 15, then 3 * 15 / 2 = 22.5, which rounds to even as 22.
                        lb_d = .Font.Size * NoPixelsInMM
                        lb_f = .Font.GetFont(NoPixelsInMM / 100)

                        If IsNothing(lb_f) Then
                            ' When the style cannot produce a font, a 5 mm Arial pixel font is
                            ' used instead.
                            lb_d = 5 * NoPixelsInMM

                            lb_f = New Drawing.Font("Arial", lb_d, FontStyle.Regular, GraphicsUnit.Pixel)
                        End If

                        lb_d = 3 * lb_d / 2
                        lb_b = New SolidBrush(Color.FromArgb(.Font.Color.Alpha, .Font.Color.Red, .Font.Color.Green, .Font.Color.Blue))
                    End With

                    With objThematicMaps.Item(mObjIndex)
                        If lb_f IsNot Nothing Then
                            Dim mPoint As Point = mPosition
                            mPoint.X = start.X + mPosition.X * NoPixelsInMM
                            mPoint.Y = start.Y + mPosition.Y * NoPixelsInMM
                            Dim p As Point = New Point(mPoint.X, mPoint.Y)

                            'Title
                            Dim t As String = String.Format("{0} ({1})", .name, objTables.Item(.src_table).Description)
                            ' The title rectangle is as wide as the measured text plus one row
                            ' height and one row high; the rows start at its bottom.
                            Dim SF As SizeF = hDc.MeasureString(t, lb_f)
                            Dim rectF As RectangleF = RectangleF.FromLTRB(mPoint.X, mPoint.Y, CInt(mPoint.X + SF.Width + lb_d), mPoint.Y + lb_d)

                            hDc.DrawString(t, lb_f, Brushes.Black, rectF)

                            mPoint.X = mPoint.X
                            mPoint.Y = rectF.Bottom
                            For i As Integer = 0 To .RangeArray.Count - 1

                                Dim pointarray() As Point
                                ' The swatch shape follows the feature type of the map's source
                                ' table, not of each range's style.
                                Select Case objTables.Item(.src_table).FeatureType
                                    Case enumFeatureType.Point
                                        ReDim pointarray(0)
                                        ' The symbol sits at the centre of the swatch column, (5 +
                                        ' 2d + 5) / 2 = 5 + d, and halfway down row i at ((i + 1)d
                                        ' + id) / 2.
                                        pointarray(0).X = mPoint.X + CInt((5 + (2 * lb_d) + 5) / 2)
                                        pointarray(0).Y = mPoint.Y + ((((i + 1) * lb_d) + (i * lb_d)) / 2)

                                        RedrawFeature_Point(hDc, .RangeArray(i).Style, GetDefaultGraphicObjectType(.RangeArray(i).Style.FeatureType), pointarray, NoPixelsInMM / 100, 1000, NoPixelsInMM, True)
                                    Case enumFeatureType.Edge
                                        ReDim pointarray(1)
                                        pointarray(0).X = mPoint.X + 5
                                        If bPrintPlot Then
                                            ' When printing, the line start moves right by the pen
                                            ' width scaled by the printer DPI against DEFAULT_DPI;
                                            ' a width of 2 at twice DEFAULT_DPI moves it 4 pixels.
                                            Dim k_x As Double = hDc.DpiX / DEFAULT_DPI
                                            Dim s_x As Double = CType(.RangeArray(i).Style, IGraphicObjectEdgeStyle).Pen.Width
                                            pointarray(0).X += CInt(s_x * k_x)
                                        End If
                                        pointarray(0).Y = mPoint.Y + ((((i + 1) * lb_d) + (i * lb_d)) / 2)
                                        pointarray(1).X = mPoint.X + 5 + 2 * lb_d
                                        pointarray(1).Y = mPoint.Y + ((((i + 1) * lb_d) + (i * lb_d)) / 2)

                                        RedrawFeature_Polyline(hDc, .RangeArray(i).Style, GetDefaultGraphicObjectType(.RangeArray(i).Style.FeatureType), pointarray, NoPixelsInMM / 100, 1000, NoPixelsInMM, False, True, bPrintPlot)
                                    Case enumFeatureType.Region
                                        ReDim pointarray(3)
                                        ' The region swatch spans 2d horizontally from 5 pixels in
                                        ' and is inset 5 pixels from the top and bottom of its
                                        ' row.
                                        pointarray(0).X = mPoint.X + 5
                                        pointarray(0).Y = mPoint.Y + ((i * lb_d) + 5)
                                        pointarray(1).X = mPoint.X + 5 + 2 * lb_d
                                        pointarray(1).Y = mPoint.Y + ((i * lb_d) + 5)
                                        pointarray(2).X = mPoint.X + 5 + 2 * lb_d
                                        pointarray(2).Y = mPoint.Y + ((i + 1) * lb_d - 5)
                                        pointarray(3).X = mPoint.X + 5
                                        pointarray(3).Y = mPoint.Y + ((i + 1) * lb_d - 5)
                                        If bPrintPlot Then
                                            pointarray(3).X += 5
                                        End If

                                        RedrawFeature_Polygon(hDc, .RangeArray(i).Style, GetDefaultGraphicObjectType(.RangeArray(i).Style.FeatureType), pointarray, NoPixelsInMM / 100, 1000, NoPixelsInMM, True)
                                End Select

                                t = .RangeArray(i).description
                                SF = hDc.MeasureString(t, lb_f)
                                ' Labels start 5 pixels after the swatch column and sit in row i
                                ' at i times the row height below the title.
                                p.X = mPoint.X + 5 + 2 * lb_d + 5
                                p.Y = mPoint.Y + i * lb_d
                                rectF = RectangleF.FromLTRB(p.X, p.Y, CInt(p.X + SF.Width + lb_d), p.Y + lb_d)
                                If lb_b IsNot Nothing Then
                                    hDc.DrawString(t, lb_f, lb_b, rectF)
                                Else
                                    hDc.DrawString(t, lb_f, Brushes.Black, rectF)
                                End If
                            Next
                        End If

                        ' Both the brush and the font are created in this method, so they are
                        ' disposed here after the last row.
                        If lb_b IsNot Nothing Then
                            lb_b.Dispose()
                        End If
                        If lb_f IsNot Nothing Then
                            lb_f.Dispose()
                        End If

                    End With
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:DrawLegend", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Draws a legend for a system feature table named by mObjName from its SUB_TYPE data relation:
    ''' the title joins the related and source table descriptions, and each sub-type style gets a
    ''' swatch and a label.
    ''' </summary>
    Private Sub DrawSubTypeLegend(ByVal hDc As Graphics, ByVal start As Point, ByVal NoPixelsInMM As Double, Optional ByVal bPrintPlot As Boolean = False)
        Try
            If mObjName.Length > 0 AndAlso objTables.ContainsKey(mObjName) AndAlso IsSystemFeatureTable(mObjName) AndAlso objDataRelations.Count > 0 Then
                mObjIndex = -1
                Dim s_d As structDataRelations = GetDataRelation(mObjName, "SUB_TYPE")

                ' The relation must start at this table and point to a loaded table, otherwise
                ' nothing is drawn.
                If String.Equals(s_d.src_table, mObjName) AndAlso objTables.ContainsKey(s_d.rel_table) Then
                    Dim rr As List(Of IGraphicObjectStyle) = GetListOfSubTypeStyleDefinitions(s_d)

                    If rr IsNot Nothing AndAlso rr.Count > 0 Then
                        Dim lb_d As Integer = 0
                        Dim lb_f As Drawing.Font = Nothing
                        Dim lb_b As Drawing.Brush = Nothing

                        With CType(mStyle, IGraphicObjectTextStyle)
                            lb_d = .Font.Size * NoPixelsInMM
                            lb_f = .Font.GetFont(NoPixelsInMM / 100)

                            If IsNothing(lb_f) Then
                                lb_d = 5 * NoPixelsInMM

                                ' The fallback font family comes from the language resource
                                ' names.font_family rather than a fixed name.
                                lb_f = New Drawing.Font(unEdLanguage.UpdateLanguageOfItem("names.font_family"), lb_d, FontStyle.Regular, GraphicsUnit.Pixel)
                            End If

                            lb_d = 3 * lb_d / 2
                            lb_b = New SolidBrush(Color.FromArgb(.Font.Color.Alpha, .Font.Color.Red, .Font.Color.Green, .Font.Color.Blue))
                        End With

                        If lb_f IsNot Nothing Then
                            Dim mPoint As Point = mPosition
                            mPoint.X = start.X + mPosition.X * NoPixelsInMM
                            mPoint.Y = start.Y + mPosition.Y * NoPixelsInMM
                            Dim p As Point = New Point(mPoint.X, mPoint.Y)

                            'Title
                            Dim t As String = String.Format("{0} ({1})", objTables.Item(s_d.rel_table).Description, objTables.Item(s_d.src_table).Description)
                            Dim SF As SizeF = hDc.MeasureString(t, lb_f)
                            Dim rectF As RectangleF = RectangleF.FromLTRB(mPoint.X, mPoint.Y, CInt(mPoint.X + SF.Width + lb_d), mPoint.Y + lb_d)

                            hDc.DrawString(t, lb_f, Brushes.Black, rectF)

                            mPoint.X = mPoint.X
                            mPoint.Y = rectF.Bottom
                            For i As Integer = 0 To rr.Count - 1

                                Dim pointarray() As Point
                                Select Case objTables.Item(mObjName).FeatureType
                                    Case enumFeatureType.Point
                                        ReDim pointarray(0)
                                        pointarray(0).X = mPoint.X + CInt((5 + (2 * lb_d) + 5) / 2)
                                        pointarray(0).Y = mPoint.Y + ((((i + 1) * lb_d) + (i * lb_d)) / 2)

                                        RedrawFeature_Point(hDc, rr.Item(i), GetDefaultGraphicObjectType(rr.Item(i).FeatureType), pointarray, NoPixelsInMM / 100, 1000, NoPixelsInMM, True)
                                    Case enumFeatureType.Edge
                                        ReDim pointarray(1)
                                        pointarray(0).X = mPoint.X + 5
                                        ' When printing, the line start moves a fixed 5 pixels
                                        ' instead of the pen-width shift used by the thematic
                                        ' legend.
                                        If bPrintPlot Then
                                            pointarray(0).X += 5
                                        End If
                                        pointarray(0).Y = mPoint.Y + ((((i + 1) * lb_d) + (i * lb_d)) / 2)
                                        pointarray(1).X = mPoint.X + 5 + 2 * lb_d
                                        pointarray(1).Y = mPoint.Y + ((((i + 1) * lb_d) + (i * lb_d)) / 2)

                                        RedrawFeature_Polyline(hDc, rr.Item(i), GetDefaultGraphicObjectType(rr.Item(i).FeatureType), pointarray, NoPixelsInMM / 100, 1000, NoPixelsInMM, True, bPrintPlot, False)
                                    Case enumFeatureType.Region
                                        ReDim pointarray(3)
                                        pointarray(0).X = mPoint.X + 5
                                        pointarray(0).Y = mPoint.Y + ((i * lb_d) + 5)
                                        pointarray(1).X = mPoint.X + 5 + 2 * lb_d
                                        pointarray(1).Y = mPoint.Y + ((i * lb_d) + 5)
                                        pointarray(2).X = mPoint.X + 5 + 2 * lb_d
                                        pointarray(2).Y = mPoint.Y + ((i + 1) * lb_d - 5)
                                        pointarray(3).X = mPoint.X + 5
                                        pointarray(3).Y = mPoint.Y + ((i + 1) * lb_d - 5)
                                        If bPrintPlot Then
                                            pointarray(3).X += 5
                                        End If

                                        RedrawFeature_Polygon(hDc, rr.Item(i), GetDefaultGraphicObjectType(rr.Item(i).FeatureType), pointarray, NoPixelsInMM / 100, 1000, NoPixelsInMM, True)
                                End Select

                                ' The label for style i is read from row i of the related table's
                                ' show_column, so the i-th style is labelled with the i-th row.
                                t = objTables.Item(s_d.rel_table).DataTable.Rows(i).Item(s_d.show_column)
                                SF = hDc.MeasureString(t, lb_f)
                                p.X = mPoint.X + 5 + 2 * lb_d + 5
                                p.Y = mPoint.Y + i * lb_d
                                rectF = RectangleF.FromLTRB(p.X, p.Y, CInt(p.X + SF.Width + lb_d), p.Y + lb_d)
                                If lb_b IsNot Nothing Then
                                    hDc.DrawString(t, lb_f, lb_b, rectF)
                                Else
                                    hDc.DrawString(t, lb_f, Brushes.Black, rectF)
                                End If
                            Next
                        End If

                        If lb_b IsNot Nothing Then
                            lb_b.Dispose()
                        End If
                        If lb_f IsNot Nothing Then
                            lb_f.Dispose()
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:DrawSubTypeLegend", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Stretches the stored bitmap over the whole frame without keeping its aspect ratio, and draws
    ''' nothing while no image is set.
    ''' </summary>
    Private Sub DrawImage(ByVal hDc As Graphics, ByVal start As Point, ByVal NoPixelsInMM As Double)
        Try
            If mImage IsNot Nothing Then
                Dim rect As Rectangle
                Dim mPoint As Point
                mPoint.X = start.X + mPosition.X * NoPixelsInMM
                mPoint.Y = start.Y + mPosition.Y * NoPixelsInMM
                rect = Rectangle.FromLTRB(mPoint.X, mPoint.Y, _
                        mPoint.X + mSize.Width * NoPixelsInMM, _
                        mPoint.Y + mSize.Height * NoPixelsInMM)

                hDc.DrawImage(mImage, rect)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:DrawImage", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Draws the style's text from the frame's top-left pixel with the font's alignments, rotated
    ''' when the font has an orientation.
    ''' </summary>
    Private Sub DrawText(ByVal hDc As Graphics, ByVal start As Point, ByVal NoPixelsInMM As Double)
        Dim mPoint As Point

        Try
            mPoint.X = start.X + mPosition.X * NoPixelsInMM
            mPoint.Y = start.Y + mPosition.Y * NoPixelsInMM
            Dim rect As Rectangle = Rectangle.FromLTRB(mPoint.X, mPoint.Y, _
                                                       mPoint.X + mSize.Width * NoPixelsInMM, _
                                                       mPoint.Y + mSize.Height * NoPixelsInMM)

            With CType(mStyle, IGraphicObjectTextStyle)
                ' The font factor NoPixelsInMM / 100 scales text with the zoom of the page, and
                ' nothing is drawn when no font results.
                Dim f As Drawing.Font = .Font.GetFont(NoPixelsInMM / 100)

                If Not IsNothing(f) Then
                    Dim b As Brush = New SolidBrush(Color.FromArgb(.Font.Color.Alpha, .Font.Color.Red, .Font.Color.Green, .Font.Color.Blue))

                    Dim strFormat As StringFormat = New StringFormat()
                    strFormat.Alignment = .Font.Alignment
                    strFormat.LineAlignment = .Font.LineAlignment

                    ' Auto text is refreshed right before reading .Text so the current grid cell's
                    ' value is shown.
                    SetAutoText()

                    Dim t As String = .Text
                    If Not Object.Equals(.Font.Orientation, 0) Then
                        ' Rotation is about the frame's top-left; the angle is negated because
                        ' positive GDI+ angles turn clockwise on a surface whose Y points down,
                        ' and ResetTransform then returns the Graphics to the identity transform.
                        hDc.TranslateTransform(mPoint.X, mPoint.Y)
                        hDc.RotateTransform(-1 * .Font.Orientation)
                        hDc.DrawString(t, f, b, 0, 0, strFormat)
                        hDc.ResetTransform()
                    Else
                        ' Alignment is applied relative to this point, since the text is drawn at
                        ' a point rather than in the frame rectangle.
                        hDc.DrawString(t, f, b, mPoint.X, mPoint.Y, strFormat)
                    End If

                    If Not IsNothing(b) Then b.Dispose()
                    strFormat.Dispose()
                    f.Dispose()
                End If
            End With
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:DrawText", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Copies one field of the layout's current grid cell into the text style; it runs only under
    ''' the same condition IsAutoText tests and first resyncs the index with parent.GridIndex.
    ''' </summary>
    Private Sub SetAutoText()
        If parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 AndAlso mObjIndex > -1 AndAlso mObjName.Length > 0 Then
            mObjIndex = parent.GridIndex

            Select Case mObjName
                Case "name"
                    With CType(mStyle, IGraphicObjectTextStyle)
                        .Text = objGrids.Item(parent.GridName).grid(mObjIndex).name
                    End With
                Case "description"
                    With CType(mStyle, IGraphicObjectTextStyle)
                        .Text = objGrids.Item(parent.GridName).grid(mObjIndex).description
                    End With
                Case "lhx"
                    With CType(mStyle, IGraphicObjectTextStyle)
                        ' The four corner keys print vertex coordinates with ToString, so the
                        ' decimal separator follows the current culture.
                        .Text = objGrids.Item(parent.GridName).grid(mObjIndex).graphic_object.Vertexes(0).X.ToString
                    End With
                Case "lhy"
                    With CType(mStyle, IGraphicObjectTextStyle)
                        .Text = objGrids.Item(parent.GridName).grid(mObjIndex).graphic_object.Vertexes(0).Y.ToString
                    End With
                Case "pdx"
                    With CType(mStyle, IGraphicObjectTextStyle)
                        .Text = objGrids.Item(parent.GridName).grid(mObjIndex).graphic_object.Vertexes(1).X.ToString
                    End With
                Case "pdy"
                    With CType(mStyle, IGraphicObjectTextStyle)
                        .Text = objGrids.Item(parent.GridName).grid(mObjIndex).graphic_object.Vertexes(1).Y.ToString
                    End With
                Case Else
                    ' An unknown key is reset to "name", so a bad field name repairs itself on the
                    ' next refresh.
                    mObjName = "name"
                    With CType(mStyle, IGraphicObjectTextStyle)
                        .Text = objGrids.Item(parent.GridName).grid(mObjIndex).name
                    End With
            End Select
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Bag filled by the last FillPropertyBag call; ChangeValueOfProperty updates and refills it,
    ''' so FillPropertyBag must run before any edit arrives.
    ''' </summary>
    Private m_pb As unEdPropertyBag

    ''' <summary>
    ''' Builds the property-grid items: first the common items, then a set chosen by type.
    ''' IsInternal True reuses the caller's bag, as ChangeValueOfProperty does after clearing it,
    ''' while False creates a new bag returned through pb.
    ''' </summary>
    Public Sub FillPropertyBag(ByRef pb As unEdPropertyBag, Optional ByVal IsInternal As Boolean = False)
        Try
            Dim bEnable As Boolean = False
            ' Grid-bound plans are the case where a grid cell drives the coordinates; this flag
            ' also picks the cell list over the zoom items below.
            If mType = enumLayoutObjectType.Plan AndAlso _
                parent.Type = enumLayoutType.GlobalTemplate AndAlso _
                parent.GridName.Length > 0 Then
                bEnable = True
            End If

            If Not IsInternal Then pb = New unEdPropertyBag

            ' ObjIndex, ObjName and Type are built with True as the last argument, while Position
            ' and ShowFrame use False and Size uses bEnable.
            pb.Properties.Add(New unEdPropertyItem("ObjIndex", _
                unEdLanguage.UpdateLanguageOfItem("names.ObjIndex_display"), unEdLanguage.UpdateLanguageOfItem("names.ObjIndex_description"), _
                unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_id"), _
                    mObjIndex, True))

            pb.Properties.Add(New unEdPropertyItem("ObjName", _
                unEdLanguage.UpdateLanguageOfItem("names.ObjName_display"), unEdLanguage.UpdateLanguageOfItem("names.ObjName_description"), _
                unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_id"), _
                    mObjName, True))

            pb.Properties.Add(New unEdPropertyItem("Type", _
                unEdLanguage.UpdateLanguageOfItem("names.Type_display"), unEdLanguage.UpdateLanguageOfItem("names.Type_description"), _
                unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_id"), _
                    mType, True))

            pb.Properties.Add(New unEdPropertyItem("Position", _
                unEdLanguage.UpdateLanguageOfItem("names.Position_display"), unEdLanguage.UpdateLanguageOfItem("names.Position_description"), _
                unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_frame_geometry"), _
                    mPosition, False))

            pb.Properties.Add(New unEdPropertyItem("Size", _
                unEdLanguage.UpdateLanguageOfItem("names.Size_display"), unEdLanguage.UpdateLanguageOfItem("names.Size_description"), _
                unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_frame_geometry"), _
                    mSize, bEnable))

            pb.Properties.Add(New unEdPropertyItem("ShowFrame", _
                unEdLanguage.UpdateLanguageOfItem("names.ShowFrame_display"), unEdLanguage.UpdateLanguageOfItem("names.ShowFrame_description"), _
                unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_frame_geometry"), _
                    mShowFrame, False))

            Select Case mType
                Case enumLayoutObjectType.Image
                    pb.Properties.Add(New unEdPropertyItem("Image", _
                        unEdLanguage.UpdateLanguageOfItem("names.Image_display"), unEdLanguage.UpdateLanguageOfItem("names.Image_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_image"), _
                            mImage, False))
                Case enumLayoutObjectType.LayoutGrid
                    ' The style item carries a custom style editor and converter, and its default
                    ' is the current style, so an edit hands back a style object to the STYLE
                    ' case.
                    Dim pi As New unEdPropertyItem("STYLE", _
                        unEdLanguage.UpdateLanguageOfItem("names.STYLE_display"), unEdLanguage.UpdateLanguageOfItem("names.STYLE_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_layout_grid"), _
                            mStyle, False)

                    pi.TableName = String.Empty
                    pi.FeatureIndex = -1
                    pi.DefaultValue = mStyle
                    pi.CustomEditor = New unEdGraphicObjectStyleTypeEditor
                    pi.CustomTypeConverter = New unEdBrowsableTypeConverter

                    pb.Properties.Add(pi)
                Case enumLayoutObjectType.Plan
                    pb.Properties.Add(New unEdPropertyItem("PlanScale", _
                        unEdLanguage.UpdateLanguageOfItem("names.PlanScale_display"), unEdLanguage.UpdateLanguageOfItem("names.PlanScale_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_map"), _
                            mPlanScale, False))

                    If bEnable Then
                        ' The current cell name is read through GridRectName, which also syncs
                        ' mObjIndex with the layout's GridIndex.
                        Dim pi As New unEdPropertyItem("GridRectName", _
                                unEdLanguage.UpdateLanguageOfItem("names.GridRectName_display"), unEdLanguage.UpdateLanguageOfItem("names.GridRectName_description"), _
                                unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_map"), _
                                    GridRectName, False)

                        Dim mList As New List(Of Object)
                        For i As Integer = 0 To unEdDeclare.objGrids(parent.GridName).grid.Count - 1
                            mList.Add(unEdDeclare.objGrids(parent.GridName).grid.Item(i).name)
                        Next

                        pi.ListOfObject = mList
                        pi.CustomEditor = New unEdListTypeEditor
                        ' SelectedItem and SelectedValue start at the default, so
                        ' ChangeValueOfProperty sees the current value until the list editor picks
                        ' another.
                        pi.SelectedItem = pi.DefaultValue
                        pi.SelectedValue = pi.DefaultValue

                        pb.Properties.Add(pi)
                    Else
                        ' UseZoom is shown as mObjIndex <> 0, so the default -1 shows True and 0
                        ' shows False.
                        pb.Properties.Add(New unEdPropertyItem("UseZoom", _
                            unEdLanguage.UpdateLanguageOfItem("names.UseZoom_display"), unEdLanguage.UpdateLanguageOfItem("names.UseZoom_description"), _
                            unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_map"), _
                                (mObjIndex <> 0), False))

                        Dim pi As unEdPropertyItem
                        ' The zoom points are read through their getters, which may build the zoom
                        ' box as a side effect.
                        pi = New unEdPropertyItem("ZoomLeftTop", _
                            unEdLanguage.UpdateLanguageOfItem("names.ZoomLeftTop_display"), unEdLanguage.UpdateLanguageOfItem("names.ZoomLeftTop_description"), _
                            unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_map"), _
                                ZoomLeftTop, False)
                        With pi
                            .CustomTypeConverter = New unEdPointTypeConverter
                        End With
                        pb.Properties.Add(pi)

                        pi = New unEdPropertyItem("ZoomRightBottom", _
                            unEdLanguage.UpdateLanguageOfItem("names.ZoomRightBottom_display"), unEdLanguage.UpdateLanguageOfItem("names.ZoomRightBottom_description"), _
                            unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_map"), _
                                ZoomRightBottom, False)
                        With pi
                            .CustomTypeConverter = New unEdPointTypeConverter
                        End With
                        pb.Properties.Add(pi)
                    End If
                Case enumLayoutObjectType.ThemaLegend
                    pb.Properties.Add(New unEdPropertyItem("FillFrame", _
                        unEdLanguage.UpdateLanguageOfItem("names.FillFrame_display"), unEdLanguage.UpdateLanguageOfItem("names.FillFrame_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_frame_geometry"), _
                            mFillFrame, False))

                    pb.Properties.Add(New unEdPropertyItem("TextFont", _
                        unEdLanguage.UpdateLanguageOfItem("names.TextFont_display"), unEdLanguage.UpdateLanguageOfItem("names.TextFont_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_legend"), _
                            TextFont, False))

                    pb.Properties.Add(New unEdPropertyItem("TextColor", _
                        unEdLanguage.UpdateLanguageOfItem("names.TextColor_display"), unEdLanguage.UpdateLanguageOfItem("names.TextColor_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_legend"), _
                            TextColor, False))

                    Dim pi As New unEdPropertyItem("ObjName", _
                        unEdLanguage.UpdateLanguageOfItem("names.ObjName_legend_display"), unEdLanguage.UpdateLanguageOfItem("names.ObjName_legend_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_legend"), _
                            mObjName, False)

                    ' The offered labels use the same "name (src_table)" format that the ObjName
                    ' setter and DrawLegend match against.
                    Dim mList As New List(Of Object)
                    For i As Integer = 0 To objThematicMaps.Count - 1
                        mList.Add(String.Format("{0} ({1})", objThematicMaps.Item(i).name, objThematicMaps.Item(i).src_table))
                    Next

                    pi.ListOfObject = mList
                    pi.CustomEditor = New unEdListTypeEditor
                    pi.SelectedItem = pi.DefaultValue
                    pi.SelectedValue = pi.DefaultValue

                    pb.Properties.Add(pi)
                Case enumLayoutObjectType.SubTypeLegend
                    pb.Properties.Add(New unEdPropertyItem("FillFrame", _
                        unEdLanguage.UpdateLanguageOfItem("names.FillFrame_display"), unEdLanguage.UpdateLanguageOfItem("names.FillFrame_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_frame_geometry"), _
                            mFillFrame, False))

                    pb.Properties.Add(New unEdPropertyItem("TextFont", _
                        unEdLanguage.UpdateLanguageOfItem("names.TextFont_display"), unEdLanguage.UpdateLanguageOfItem("names.TextFont_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_legend"), _
                            TextFont, False))

                    pb.Properties.Add(New unEdPropertyItem("TextColor", _
                        unEdLanguage.UpdateLanguageOfItem("names.TextColor_display"), unEdLanguage.UpdateLanguageOfItem("names.TextColor_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_legend"), _
                            TextColor, False))

                    Dim pi As New unEdPropertyItem("ObjName", _
                        unEdLanguage.UpdateLanguageOfItem("names.ObjName_legend_display"), unEdLanguage.UpdateLanguageOfItem("names.ObjName_legend_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_legend"), _
                            mObjName, False)

                    ' Only system feature tables are offered, the same test DrawSubTypeLegend
                    ' applies before drawing.
                    Dim mList As New List(Of Object)
                    Dim t As List(Of String) = objTables.Keys.ToList
                    For i As Integer = 0 To t.Count - 1
                        If IsSystemFeatureTable(t.Item(i)) Then
                            mList.Add(t.Item(i))
                        End If
                    Next

                    pi.ListOfObject = mList
                    pi.CustomEditor = New unEdListTypeEditor
                    pi.SelectedItem = pi.DefaultValue
                    pi.SelectedValue = pi.DefaultValue

                    pb.Properties.Add(pi)
                Case enumLayoutObjectType.Text
                    pb.Properties.Add(New unEdPropertyItem("FillFrame", _
                        unEdLanguage.UpdateLanguageOfItem("names.FillFrame_display"), unEdLanguage.UpdateLanguageOfItem("names.FillFrame_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_frame_geometry"), _
                            mFillFrame, False))

                    pb.Properties.Add(New unEdPropertyItem("TextFont", _
                        unEdLanguage.UpdateLanguageOfItem("names.TextFont_display"), unEdLanguage.UpdateLanguageOfItem("names.TextFont_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_text"), _
                            TextFont, False))

                    pb.Properties.Add(New unEdPropertyItem("TextColor", _
                        unEdLanguage.UpdateLanguageOfItem("names.TextColor_display"), unEdLanguage.UpdateLanguageOfItem("names.TextColor_description"), _
                        unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_text"), _
                            TextColor, False))

                    ' Texts can only become auto text in a grid-bound global template; there the
                    ' text item and field list depend on whether auto text is on.
                    If parent.Type = enumLayoutType.GlobalTemplate AndAlso parent.GridName.Length > 0 Then
                        pb.Properties.Add(New unEdPropertyItem("IsAutoText", _
                            unEdLanguage.UpdateLanguageOfItem("names.IsAutoText_display"), unEdLanguage.UpdateLanguageOfItem("names.IsAutoText_description"), _
                            unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_text"), _
                                IsAutoText, False))
                        If mObjIndex > -1 AndAlso mObjName.Length > 0 Then
                            ' The text is refreshed before being shown so the item displays the
                            ' current cell's value.
                            SetAutoText()
                            pb.Properties.Add(New unEdPropertyItem("Text", _
                                unEdLanguage.UpdateLanguageOfItem("names.Text_display"), unEdLanguage.UpdateLanguageOfItem("names.Text_description"), _
                                unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_text"), _
                                    CType(Style, IGraphicObjectTextStyle).Text, True))

                            Dim pi As New unEdPropertyItem("ObjName", _
                                unEdLanguage.UpdateLanguageOfItem("names.ObjName_auto_display"), unEdLanguage.UpdateLanguageOfItem("names.ObjName_auto_description"), _
                                unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_text"), _
                                    mObjName, False)

                            Dim n() As Object = _
                                {"name", "description", _
                                 "lhx", "lhy", "pdx", "pdy"}

                            pi.ListOfObject = n.ToList
                            pi.CustomEditor = New unEdListTypeEditor
                            pi.SelectedItem = pi.DefaultValue
                            pi.SelectedValue = pi.DefaultValue

                            pb.Properties.Add(pi)
                        Else
                            pb.Properties.Add(New unEdPropertyItem("Text", _
                                         unEdLanguage.UpdateLanguageOfItem("names.Text_display"), unEdLanguage.UpdateLanguageOfItem("names.Text_description"), _
                                         unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_text"), _
                                             CType(Style, IGraphicObjectTextStyle).Text, False))
                        End If
                    Else
                        pb.Properties.Add(New unEdPropertyItem("Text", _
                                     unEdLanguage.UpdateLanguageOfItem("names.Text_display"), unEdLanguage.UpdateLanguageOfItem("names.Text_description"), _
                                     unEdLanguage.UpdateLanguageOfItem("names.layout_object_property_category_detail_text"), _
                                         CType(Style, IGraphicObjectTextStyle).Text, False))
                    End If
            End Select

            ' The bag is remembered so later edits can update items and rebuild it.
            m_pb = pb
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:FillPropertyBag", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Routes a property-grid change to the matching unEdPropertyItem by the type name of the
    ''' changed descriptor.
    ''' </summary>
    Public Sub SetPropertyValue(ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        Try
            Dim tName As String = e.ChangedItem.PropertyDescriptor.GetType.Name

            ' Merged descriptors, which the grid uses when several objects are selected together,
            ' are ignored.
            If Not String.Equals(tName, "MergePropertyDescriptor") Then
                If String.Equals(tName, "ReflectPropertyDescriptor") Then
                    ' A change to a sub-value of an expandable item, such as one coordinate of
                    ' Position, is applied as a change of its parent item.
                    If String.Equals(e.ChangedItem.Parent.PropertyDescriptor.GetType.Name, "unEdPropertyDescriptor") Then
                        Dim pi As unEdPropertyItem = CType(e.ChangedItem.Parent.PropertyDescriptor, unEdPropertyDescriptor).Item
                        ChangeValueOfProperty(pi)
                    End If
                ElseIf String.Equals(tName, "unEdPropertyDescriptor") Then
                    Dim pi As unEdPropertyItem = CType(e.ChangedItem.PropertyDescriptor, unEdPropertyDescriptor).Item
                    ChangeValueOfProperty(pi)
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:SetPropertyValue", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one edited item back through the matching property and then rebuilds the bag so
    ''' dependent items show their new values.
    ''' </summary>
    Private Sub ChangeValueOfProperty(ByVal pi As unEdPropertyItem)
        Try
            Dim x As Object = Nothing

            ' The selected value is used only when the item has a custom editor that chose one;
            ' otherwise the item's default value carries the edit.
            If pi.CustomEditor Is Nothing OrElse pi.SelectedValue Is Nothing Then
                x = pi.DefaultValue
            Else
                x = pi.SelectedValue
            End If

            Select Case pi.Name
                ' Index edits are ignored here; the index changes through UseZoom, GridRectName
                ' and the other setters.
                Case "ObjIndex"
                Case "ObjName"
                    If x IsNot Nothing Then
                        ObjName = x.ToString
                    End If
                    ' Setting the name can reset an auto-text field to "name", so the list item is
                    ' updated to what was actually stored.
                    If mType = enumLayoutObjectType.Text AndAlso IsAutoText Then
                        For Each item As unEdPropertyItem In m_pb.Properties
                            If String.Equals(item.Name, "ObjName") Then
                                item.DefaultValue = mObjName
                            End If
                        Next
                    End If
                Case "Type"
                    If x IsNot Nothing Then
                        Type = CType(x, enumLayoutObjectType)
                    End If
                Case "Position"
                    If x IsNot Nothing Then
                        Position = CType(x, Point)
                    End If
                Case "Size"
                    If x IsNot Nothing Then
                        Size = CType(x, Size)
                    End If
                    ' A plan size change moves the zoom vertices, so both zoom items are
                    ' refreshed.
                    If mType = enumLayoutObjectType.Plan Then
                        For Each item As unEdPropertyItem In m_pb.Properties
                            If String.Equals(item.Name, "ZoomLeftTop") Then
                                item.DefaultValue = ZoomLeftTop
                            ElseIf String.Equals(item.Name, "ZoomRightBottom") Then
                                item.DefaultValue = ZoomRightBottom
                            End If
                        Next
                    End If
                Case "ShowFrame"
                    If x IsNot Nothing Then
                        ShowFrame = CType(x, Boolean)
                    End If
                Case "FillFrame"
                    If x IsNot Nothing Then
                        FillFrame = CType(x, Boolean)
                    End If
                Case "Image"
                    If x IsNot Nothing Then
                        Image = CType(x, Image)
                    End If
                Case "PlanScale"
                    If x IsNot Nothing Then
                        PlanScale = CType(x, Integer)
                    End If
                    ' A new scale can change both the zoom vertices and, in grid templates, the
                    ' size, so all three items are refreshed.
                    If mType = enumLayoutObjectType.Plan Then
                        For Each item As unEdPropertyItem In m_pb.Properties
                            If String.Equals(item.Name, "ZoomLeftTop") Then
                                item.DefaultValue = ZoomLeftTop
                            ElseIf String.Equals(item.Name, "ZoomRightBottom") Then
                                item.DefaultValue = ZoomRightBottom
                            ElseIf String.Equals(item.Name, "Size") Then
                                item.DefaultValue = mSize
                            End If
                        Next
                    End If
                Case "UseZoom"
                    If x IsNot Nothing Then
                        ' The Boolean converts to the integer index: True becomes -1 so DrawPlan
                        ' keeps the stored zoom, and False becomes 0 so the plan's current view is
                        ' followed.
                        ObjIndex = CType(x, Integer)
                    End If
                Case "ZoomLeftTop"
                    If x IsNot Nothing Then
                        ZoomLeftTop = CType(x, unEdPoint)
                    End If
                    If mType = enumLayoutObjectType.Plan Then
                        ' Moving the top-left shifts the bottom-right, so that item and the size
                        ' are refreshed.
                        For Each item As unEdPropertyItem In m_pb.Properties
                            If String.Equals(item.Name, "ZoomRightBottom") Then
                                item.DefaultValue = ZoomRightBottom
                            ElseIf String.Equals(item.Name, "Size") Then
                                item.DefaultValue = mSize
                            End If
                        Next
                    End If
                Case "ZoomRightBottom"
                    If x IsNot Nothing Then
                        ZoomRightBottom = CType(x, unEdPoint)
                    End If
                    If mType = enumLayoutObjectType.Plan Then
                        ' Moving the bottom-right recomputes the top-left, so that item and the
                        ' size are refreshed.
                        For Each item As unEdPropertyItem In m_pb.Properties
                            If String.Equals(item.Name, "ZoomLeftTop") Then
                                item.DefaultValue = ZoomLeftTop
                            ElseIf String.Equals(item.Name, "Size") Then
                                item.DefaultValue = mSize
                            End If
                        Next
                    End If
                Case "GridRectName"
                    If x IsNot Nothing Then
                        GridRectName = x.ToString
                    End If
                Case "Text"
                    If x IsNot Nothing Then
                        ' Text is written straight into the style, which is why the auto-text Text
                        ' item is built with True instead.
                        CType(Style, IGraphicObjectTextStyle).Text = x.ToString
                    End If
                Case "TextFont"
                    If x IsNot Nothing Then
                        TextFont = CType(x, System.Drawing.Font)
                    End If
                Case "TextColor"
                    If x IsNot Nothing Then
                        TextColor = CType(x, Color)
                    End If
                Case "IsAutoText"
                    If x IsNot Nothing Then
                        IsAutoText = CType(x, Boolean)
                    End If
                Case "STYLE"
                    If x IsNot Nothing Then
                        ' The style is stored in the field directly, so the region-style check of
                        ' the Style setter does not run for this edit.
                        mStyle = CType(x, IGraphicObjectStyle)
                    End If
            End Select

            ' Clearing and refilling the same bag object updates the list, enabled flags and
            ' derived values in place; this needs m_pb from an earlier FillPropertyBag.
            m_pb.Properties.Clear()
            FillPropertyBag(m_pb, True)
        Catch ex As Exception
            GlobalWriteError("unEdLayoutObject:ChangeValueOfProperty", ex, "", "unEd")
        End Try
    End Sub

End Class
