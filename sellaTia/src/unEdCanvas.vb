' Shows a map view kept in a screen-sized off-screen bitmap, and turns mouse, wheel and key input
' on a PictureBox into view changes, selections and edits, chosen by the working mode. MouseDown,
' MouseMove, MouseUp, MouseWheel and PreviewKeyDown dispatch to per-mode handlers, and plugins see
' each MouseUp first and may consume it. Each move with no button pressed recomputes the snap
' state, which later clicks read through SnapOrPoint. The handlers share _mHelpPolygon for entered
' vertexes and the first/second selection fields for two-click tools. A view change edits the zoom
' rectangle, which holds map units times 100, then calls Redraw and picPic.Refresh, while Paint
' copies the bitmap to the screen; every input handler returns at once while _mProcessingData is
' set.
Option Strict Off
Option Explicit On

Imports sellaTia.TypeLib

Partial Friend Class unEdCanvas

    ''' <summary>
    ''' Raised by TableAdd only when the name is new, and by TableRemove every time, found or not.
    ''' </summary>
    Public Event RefreshListOfTables As RefreshListOfTablesEventHandler
    ''' <summary>
    ''' Raised with wmNoMode when MouseUp_SelectedMove finishes moving the selected features.
    ''' </summary>
    Public Event ReSetWorkingMode As ReSetWorkingModeEventHandler

    ''' <summary>
    ''' Sized to the whole screen in the constructor. Paint, every rubber-line and snap-mark
    ''' repaint, and GetImage copy from it unscaled at the origin.
    ''' </summary>
    Private _mMemBmp As Bitmap

    'draw
    Private _mvarZoomRect As Rectangle
    ''' <summary>
    ''' Pixel offset subtracted from a pointer position before it is divided by the scale rate in
    ''' every pixel-to-unit conversion here.
    ''' </summary>
    Private _mvarMarginXY As Point
    ''' <summary>
    ''' Pixels per zoom-rectangle unit. It stays 0 until ScaleRateRecalcul or the property sets it,
    ''' so handlers that divide by it return first when it is 0.
    ''' </summary>
    Private _mdblScaleRate As Double
    ''' <summary>
    ''' Set by ScaleRateRecalcul to 10 × pixels per millimetre ÷ scale rate, so a demanded scale D
    ''' gives 10 × D.
    ''' </summary>
    Private _mdblCurrentScale As Double

    'draw
    Private _mNoPixelsInMM As Double


    'string list canvas table
    Private _mListOfTableNames As New List(Of structCanvasTable)
    ''' <summary>
    ''' Names of the tables whose Show flag is set, kept in step with _mListOfTableNames by Tables,
    ''' TableAdd and TableRemove; plugins receive this list on MouseUp.
    ''' </summary>
    Private _m_list_of_names As New List(Of String)

    'working mode
    Private _mvarWorkingMode As enumWorkingMode

    'snap
    Private _mSnapModePoint As Boolean = False
    ''' <summary>
    ''' Line snap off also forces perpendicular snap off (see SnapModeLine).
    ''' </summary>
    Private _mSnapModeLine As Boolean = False
    Private _mSnapModePerpendicular As Boolean = False
    ''' <summary>
    ''' An empty name means the pointer does not snap; SnapOrPoint and MouseMove_DrawSnap test only
    ''' this field.
    ''' </summary>
    Private _mSnapTableName As String = ""
    ''' <summary>
    ''' Feature index in _mSnapTableName, or -1 when nothing snaps.
    ''' </summary>
    Private _mSnapIndex As Integer = -1
    ''' <summary>
    ''' The snapped point, or a copy of the pointer position when nothing snaps, rewritten on every
    ''' move with no button pressed.
    ''' </summary>
    Private _mSnapPoint As New unEdPoint
    'zde je ulozen bod na kterem se zrovna nachazi kurzor mysi v te dobe mouse up a mouse move

    'selected
    'in processing of moving feature
    Private _mEditedTable As String = String.Empty

    ''' <summary>
    ''' Sub type given to each feature AddInsert creates and passed to SetEdited; -999999 until it
    ''' is set.
    ''' </summary>
    Private _mEditedSubType As Integer = -999999

    'Editing
    Private _mListOfEditedObjects As List(Of structEditedObject)

    'now are pens created in unedcanvas initializer() and then used
    Private _mEditInnerPen As Pen
    ''' <summary>
    ''' Fills with the inner pen's light green.
    ''' </summary>
    Private _mEditBrush As Brush
    ''' <summary>
    ''' Thin red pen for the zoom box, rubber lines and the snap mark.
    ''' </summary>
    Private _mEditSimplePen As Pen
    ''' <summary>
    ''' Built in the constructor as a hollow red band wide enough to hold the inner pen.
    ''' </summary>
    Private _mEditOuterPen As Pen

    'helper variables (because of flickering of screen)
    Private _mHlpZoom As Rectangle

    Private _mHlpMousePointer As Cursor

    'Editing (add object line) - vynuti zadani atributu pro prvni a posledni bod zvolene vrstvy
    Private _mFromFeature As String = ""
    ''' <summary>
    ''' For a line being added: the point table and sellaTiaID snapped at its first vertex, later
    ''' its FromConnection; the To pair holds the same for the latest vertex and becomes
    ''' ToConnection.
    ''' </summary>
    Private _mFromFeatureID As String = ""
    Private _mToFeature As String = ""
    Private _mToFeatureID As String = ""

    'vertexes being entered (new feature, measure, selection polygon, base point of a move)
    Private _mHelpPolygon As New List(Of unEdPoint)
    ''' <summary>
    ''' Type picked on the add toolbar; GetAddGraphicObjectType falls back to the table default when
    ''' it does not fit.
    ''' </summary>
    Private _mAddGraphicObjectType As enumGraphicObjectType = enumGraphicObjectType.None

    'specialedit (first selected and second selected object)
    Private _mFirstSelectedTable As String = ""
    ''' <summary>
    ''' -1 means no first feature is picked yet; wmSelectBetween and the trim, extend, join and cut
    ''' tools both use the first pair.
    ''' </summary>
    Private _mFirstSelectedIndex As Integer = -1

    Private _mFirstSecondPart As Integer = -1
    Private _mSecondSelectedTable As String = ""
    Private _mSecondSelectedIndex As Integer = -1
    ''' <summary>
    ''' Point on the first feature filled in by GetClosestDistance at the first click;
    ''' SpecEditFirstSecond uses it to choose the crossing, the kept part or the end.
    ''' </summary>
    Private _mFirstSelectedPoint As New unEdPoint

    ''' <summary>
    ''' Set by AddInsert to the table and index of the feature it has just added.
    ''' </summary>
    Private _mJustEditedTable As String = ""
    Private _mJustEditedIndex As Integer = -1

    'pokud je v prubehu spusteni funkce - aby mohla byt spusteno opakovane
    Private _mProcessingData As Boolean = False

    ''' <summary>
    ''' An exception here is logged and not rethrown, so fields assigned after the failing step stay
    ''' Nothing or zero.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Try

            _mProcessingData = False

            ' Starts as the screen bounds, upright with Top below Bottom, until ScaleRateRecalcul
            ' turns it map-up.
            _mvarZoomRect = My.Computer.Screen.Bounds

            _mMemBmp = New Bitmap(My.Computer.Screen.Bounds.Width, My.Computer.Screen.Bounds.Height)

            _mvarMarginXY.X = 0
            _mvarMarginXY.Y = 0
            _mvarWorkingMode = enumWorkingMode.wmNoMode

            _mdblCurrentScale = 1000

            ' Pixels per millimetre; ScaleRateRecalcul uses it for both the demanded scale and the
            ' shown scale.
            _mNoPixelsInMM = unEdMain.Get_NoPXInMM_X(Nothing)

            _mListOfTableNames.Clear()
            _m_list_of_names.Clear()

            _mListOfEditedObjects = New List(Of structEditedObject)

            _mEditInnerPen = New Pen(Color.LightGreen, 2)
            _mEditBrush = New SolidBrush(_mEditInnerPen.Color)
            _mEditSimplePen = New Pen(Color.Red, 1)

            ' Outer width is inner width + 2, here 4. The compound array {0, 0.25, 0.75, 1} draws
            ' two 1-pixel red strips with a 2-pixel gap, exactly the inner pen's width.
            _mEditOuterPen = New Pen(_mEditSimplePen.Color, (2 + _mEditInnerPen.Width))
            With _mEditOuterPen
                .CompoundArray = New Single() {0, (1 / _mEditOuterPen.Width), (1 - (1 / _mEditOuterPen.Width)), 1}
                .DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                .DashCap = System.Drawing.Drawing2D.DashCap.Round
                .DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                .MiterLimit = 0
            End With

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:New", ex, "", "unEd")
        End Try

    End Sub

    'sets and gets
    
    Friend Property ScaleRate() As Double
        Get
            ScaleRate = _mdblScaleRate
        End Get
        Set(ByVal Value As Double)
            _mdblScaleRate = Value
        End Set
    End Property
    
    Friend Property MarginXY() As Point
        Get
            MarginXY = _mvarMarginXY
        End Get
        Set(ByVal Value As Point)
            _mvarMarginXY = Value
        End Set
    End Property
    
    Friend Property ZoomRect() As Rectangle
        Get
            ZoomRect = _mvarZoomRect
        End Get
        Set(ByVal Value As Rectangle)
            _mvarZoomRect = Value
        End Set
    End Property

    Friend Property WorkingMode() As enumWorkingMode
        Get
            WorkingMode = _mvarWorkingMode
        End Get
        Set(ByVal Value As enumWorkingMode)
            _mvarWorkingMode = Value
        End Set
    End Property
    
    ''' <summary>
    ''' The getter hands out the live list. The setter adopts the given list object itself and
    ''' rebuilds the shown-names list from its Show flags.
    ''' </summary>
    Friend Property Tables() As List(Of structCanvasTable)
        Get
            Tables = _mListOfTableNames
        End Get
        Set(ByVal Value As List(Of structCanvasTable))
            _mListOfTableNames = Value

            _m_list_of_names.Clear()
            For Each oObj In _mListOfTableNames
                If oObj.Show = True Then
                    _m_list_of_names.Add(oObj.Name)
                End If
            Next
        End Set
    End Property

    Friend Property SnapModePoint() As Boolean
        Get
            SnapModePoint = _mSnapModePoint
        End Get
        Set(ByVal Value As Boolean)
            _mSnapModePoint = Value
        End Set
    End Property
   
    ''' <summary>
    ''' Turning line snap off also clears perpendicular snap; setting perpendicular on does not turn
    ''' line snap on.
    ''' </summary>
    Friend Property SnapModeLine() As Boolean
        Get
            SnapModeLine = _mSnapModeLine
        End Get
        Set(ByVal Value As Boolean)
            _mSnapModeLine = Value
            If _mSnapModeLine = False Then
                _mSnapModePerpendicular = False
            End If
        End Set
    End Property
    
    Friend Property SnapModePerpendicular() As Boolean
        Get
            SnapModePerpendicular = _mSnapModePerpendicular
        End Get
        Set(ByVal Value As Boolean)
            _mSnapModePerpendicular = Value
        End Set

    End Property

    ''' <summary>
    ''' Only ZoomIn and ZoomPan use a left press, to anchor the drag; a middle press starts a pan in
    ''' any mode.
    ''' </summary>
    Friend Sub MouseDown(ByVal picPic As PictureBox, ByVal e As MouseEventArgs)
        Try
            'samotne mouse move se bude zaujimat o zoomrect, markeryplan a markerscreen

            'v pripade, ze je v prubehu spousteni procedury unedmain._unedcanvas._mprocessingdata =true - nemuze se
            'pustit dalsi instance
            If _mProcessingData = True Then Exit Sub

            If e.Button = Windows.Forms.MouseButtons.Left Then
                Select Case _mvarWorkingMode

                    Case enumWorkingMode.ZoomIn
                        MouseDown_ZoomIn(picPic, e.Location.X, e.Location.Y)

                    Case enumWorkingMode.ZoomPan
                        MouseDown_ZoomPan(picPic, e.Location.X, e.Location.Y)

                End Select

            ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
                MouseDown_ZoomPan(picPic, e.Location.X, e.Location.Y)
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:MouseDown", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' A plugin that returns True consumes the click and no mode handler runs. The right button
    ''' ends a measure or a selection polygon by passing a NaN point.
    ''' </summary>
    Friend Sub MouseUp(ByVal picPic As PictureBox, ByVal e As MouseEventArgs, _
                       ByRef info_status As ToolStripStatusLabel)

        Try
            'v pripade, ze je v prubehu spousteni procedury unedmain._unedcanvas._mprocessingdata =true - nemuze se
            'pustit dalsi instance
            If _mProcessingData = True Then Exit Sub

            Dim sol As Boolean = False
            Dim pozice As New unEdPoint

            'vypocte souradnice, na kterych je provedeno MouseUp
            unEdGraphicObject.RecalculatePixelsToUnits(e.Location.X, e.Location.Y, pozice.X, pozice.Y, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate)

            'vyhraceni pouze shift
            If ListOfPlugins.Count > 0 AndAlso _mListOfTableNames.Count > 0 AndAlso bMouseUpShiftKeyShowProperties <> My.Computer.Keyboard.ShiftKeyDown Then

                For i = 0 To ListOfPlugins.Count - 1
                    ' The plugins get 100 × scale rate, which is pixels per map unit because the
                    ' zoom rectangle holds hundredths.
                    sol = ListOfPlugins(i).Event_MouseUp(picPic, e, _mvarWorkingMode, 100 * _mdblScaleRate, pozice, _m_list_of_names)
                    If sol = True Then Exit For
                Next i

            End If

            If sol = False Then

                'pokud je nastaveno to plugin, pak neprovede dale nic

                If e.Button = System.Windows.Forms.MouseButtons.Left Then
                    Select Case _mvarWorkingMode

                        Case enumWorkingMode.ZoomIn
                            MouseUp_ZoomIn(picPic)

                        Case enumWorkingMode.wmZoomOut
                            ' A click in zoom-out mode acts like the minus key.
                            PreviewKeyDown(picPic, Keys.Subtract)

                        Case enumWorkingMode.ZoomPan
                            MouseUp_ZoomPan(picPic, e.Location.X, e.Location.Y)

                        Case enumWorkingMode.wmInfo
                            MouseUp_FeatureInfo(picPic, pozice)

                        Case enumWorkingMode.InfoMeasure
                            MouseUp_InfoMeasure(picPic, pozice, info_status)

                        Case enumWorkingMode.wmSelect, enumWorkingMode.wmSelectBetween, _
                             enumWorkingMode.wmSelectTreeUp, enumWorkingMode.wmSelectTreeDown
                            MouseUp_Select(picPic, pozice)

                        Case enumWorkingMode.SelectFeatureByPolygon
                            MouseUp_SelectByPolygon(picPic, pozice)

                        Case enumWorkingMode.SelectFeatureMove
                            MouseUp_SelectedMove(picPic, pozice)

                        Case enumWorkingMode.wmAdd
                            MouseUp_AddNew(picPic, pozice)

                        Case enumWorkingMode.unEdDeleteMode
                            MouseUp_Delete(picPic, pozice)

                        Case enumWorkingMode.wmEdit
                            MouseUp_Edit(picPic, pozice)

                        Case enumWorkingMode.EditVertex, enumWorkingMode.GeomSplitPart
                            MouseUp_Edit_Vertex(picPic, pozice)

                        Case enumWorkingMode.wmEditLineTrim, _
                             enumWorkingMode.wmEditLineExtend, enumWorkingMode.wmEditJoin, _
                             enumWorkingMode.wmEditCut
                            MouseUp_SpecEdit_FirstSecond(picPic, pozice)

                    End Select

                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    Select Case _mvarWorkingMode
                        Case enumWorkingMode.InfoMeasure
                            ' The NaN X is the end-of-input signal that MouseUp_InfoMeasure and
                            ' MouseUp_SelectByPolygon test.
                            MouseUp_InfoMeasure(picPic, New unEdPoint(Double.NaN, Double.NaN, Double.NaN), info_status)

                        Case enumWorkingMode.SelectFeatureByPolygon
                            MouseUp_SelectByPolygon(picPic, New unEdPoint(Double.NaN, Double.NaN, Double.NaN))
                    End Select
                ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
                    MouseUp_ZoomPan(picPic, e.Location.X, e.Location.Y)
                End If
            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:MouseUp", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Moves with no button drive snapping and rubber lines; left or middle drags drive the zoom
    ''' box and the pan.
    ''' </summary>
    Friend Sub MouseMove(ByVal picPic As PictureBox, ByVal e As MouseEventArgs, _
                         ByRef coor_status As ToolStripStatusLabel, ByRef info_status As ToolStripStatusLabel)
        Dim _dr As Graphics
        Dim _snaped As Boolean

        Try
            'zaskrtneto pokud je v prubehu jakychkoliv zmen!!!!
            If _mProcessingData = True Then Exit Sub

            Dim _location_uc As New unEdPoint

            'vypocte souradnice, na kterych je provedeno MouseMove
            unEdGraphicObject.RecalculatePixelsToUnits(e.Location.X, e.Location.Y, _location_uc.X, _location_uc.Y, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate)

            ' The status shows the pointer in map units with two decimals.
            coor_status.Text = String.Format("x={0:f2} y={1:f2}", _location_uc.X, _location_uc.Y)
            coor_status.Invalidate()

            _dr = picPic.CreateGraphics

            If e.Button = Windows.Forms.MouseButtons.None Then
                ' The snap must be worked out before the mode handler runs, because the handlers
                ' read it through SnapOrPoint.
                MouseMove_Snap(_dr, _location_uc)
                _snaped = False

                'specialní funkce v módech kam nekcreslí snap navíc
                Select Case _mvarWorkingMode

                    Case enumWorkingMode.InfoMeasure
                        _snaped = MouseMove_InfoMeasure(_dr, _location_uc, info_status)

                    Case enumWorkingMode.SelectFeatureByPolygon
                        _snaped = MouseMove_SelectByPolygon(_dr, e.Location.X, e.Location.Y)

                    Case enumWorkingMode.SelectFeatureMove
                        _snaped = MouseMove_SelectedMove(_dr, _location_uc)

                    Case enumWorkingMode.wmAdd
                        _snaped = MouseMove_AddNew(_dr, _location_uc)

                    Case enumWorkingMode.wmEdit, enumWorkingMode.EditVertex, enumWorkingMode.GeomSplitPart
                        ' Each handler returns True when it has just repainted and drawn its
                        ' rubber lines. The snap mark then goes on top without a repaint that
                        ' would wipe the lines.
                        _snaped = MouseMove_Edit(_dr, _location_uc)
                End Select
                MouseMove_DrawSnap(_dr, Not _snaped)
            Else
                If e.Button = Windows.Forms.MouseButtons.Left Then

                    Select Case _mvarWorkingMode

                        Case enumWorkingMode.ZoomIn
                            MouseMove_ZoomIn(_dr, e.Location.X, e.Location.Y)

                        Case enumWorkingMode.ZoomPan
                            MouseMove_ZoomPan(_dr, e.Location.X, e.Location.Y)

                    End Select

                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then

                ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
                    MouseMove_ZoomPan(_dr, e.Location.X, e.Location.Y)

                End If
            End If

            'Pokud je z nejake duvodu na markru kresleny snap, pak ktere funkce vykonaji, pak při dragging potom je vymaze,
            'aby to nezustalo v okne. ale jen pokud je snap zaskrtnuty
            'tzn pro tyto - mm_snap, mm_infomeasure, mm_selectbypolygon, mm_editmove

            _dr.Dispose()

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:MouseMove", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Zooms by a fifth of the view width on each side, then shifts the view so the map point that
    ''' was under the pointer is under it again.
    ''' </summary>
    Friend Sub MouseWheel(ByVal picPic As PictureBox, ByVal delta As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim _servis As unEdServis

        Dim _old_mouse_location As Point
        Dim _posunX As Single
        Dim _posunY As Single
        Dim _xsm As Integer
        Dim _xse As Integer
        Dim _ysm As Integer
        Dim _yse As Integer

        If _mProcessingData = True Then Exit Sub
        _servis = New unEdServis
        ' The cursor is set to the wait cursor here, but Finally clears only the status text.
        _servis.SetCursor(Cursors.WaitCursor)
        _servis.StatusValue("Překresluji ...")
        ' cely zoomrect posunout a
        Try
            If _mdblScaleRate <> 0 Then
                _posunX = Math.Abs((_mvarZoomRect.Right - _mvarZoomRect.Left) / 5)
                _posunY = 0
                'ROZDIL MUSI BYT - JAKY JE ROZDIL MEZI CENTREM OBRAZOVKY A NADOLU XY, AT ZOOMUJE OKOLO NEJ AC SE SPRAVNE UMISTI DO MATICE, TAK POTOM I PRO X
                _old_mouse_location.X = _mvarZoomRect.Left + ((x - _mvarMarginXY.X) / _mdblScaleRate)
                _old_mouse_location.Y = _mvarZoomRect.Top - ((y - _mvarMarginXY.Y) / _mdblScaleRate)

                If delta < 0 Then
                    'vzdalujeme - scale mensi
                    unEdGraphicObject.ChangeZoomByValue(CInt(-1 * _posunX), CInt(-1 * _posunX), CInt(_posunX), CInt(_posunX), _mvarZoomRect)
                Else
                    'priblizujeme - scale vetsi
                    unEdGraphicObject.ChangeZoomByValue(CInt(_posunX), CInt(_posunX), CInt(-1 * _posunX), CInt(-1 * _posunX), _mvarZoomRect)
                End If
                Using _gr As Graphics = picPic.CreateGraphics
                    ' The scale must be recomputed for the new rectangle before the old point can
                    ' be placed in pixels again.
                    ScaleRateRecalcul(picPic.Width, picPic.Height, _gr, 0)
                End Using
                _xsm = _mvarZoomRect.Left
                _ysm = _mvarZoomRect.Top
                _xse = _mvarZoomRect.Right
                _yse = _mvarZoomRect.Bottom
                ' Pixel where the remembered point now falls. Y is measured from Top downwards
                ' because map Y grows upward.
                _posunX = _mvarMarginXY.X + ((_old_mouse_location.X - _xsm) * _mdblScaleRate)
                _posunY = _mvarMarginXY.Y + ((_ysm - _old_mouse_location.Y) * _mdblScaleRate)
                ' Shifting both edges by the pixel error divided by the scale brings the point
                ' back under the pointer. For example, a point that falls at pixel 300 with the
                ' pointer at 250 and scale 0.5 moves the view by 100 units.
                _xse = _xse + ((_posunX - x) / _mdblScaleRate)
                _ysm = _ysm - ((_posunY - y) / _mdblScaleRate)
                _xsm = _xsm + ((_posunX - x) / _mdblScaleRate)
                _yse = _yse - ((_posunY - y) / _mdblScaleRate)
                _mvarZoomRect = Rectangle.FromLTRB(_xsm, _ysm, _xse, _yse)

                Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
                picPic.Refresh()

            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:MouseWheel", ex, "", "unEd")
        Finally
            _servis.ClearStatus()

        End Try

    End Sub

    ''' <summary>
    ''' A pan or zoom key moves the view by a tenth of its width, then redraws. Keys not listed
    ''' change nothing and skip the redraw.
    ''' </summary>
    Friend Sub PreviewKeyDown(ByVal picPic As PictureBox, ByVal KeyCode As Keys)
        Dim _refresh_redraw As Boolean
        Dim _max_value As Integer

        Try
            If _mProcessingData = True Then Exit Sub
            _refresh_redraw = True

            _max_value = CInt(Math.Abs((_mvarZoomRect.Right - _mvarZoomRect.Left) / 10))

            Select Case KeyCode
                Case Keys.Escape
                    If _mvarWorkingMode = enumWorkingMode.wmAdd Then
                        ' AddNew redraws by itself, so the shared redraw is skipped.
                        AddNew(picPic)
                        _refresh_redraw = False

                    ElseIf _mvarWorkingMode = enumWorkingMode.wmEdit Then
                        'deselect all vertex now selected

                        If _mListOfEditedObjects.Count > 0 Then

                            ' Each entry is copied out, changed and stored back, so the list keeps
                            ' the cleared vertex choice.
                            For i = 0 To _mListOfEditedObjects.Count - 1
                                Dim _edited As structEditedObject = _mListOfEditedObjects(i)
                                _edited.EditedVertex = -1
                                _mListOfEditedObjects(i) = _edited
                            Next

                        End If

                    Else
                        ' In any other mode Escape leaves the mode and redraws through
                        ' RefreshWorkingMode.
                        _mvarWorkingMode = enumWorkingMode.wmNoMode
                        RefreshWorkingMode(picPic)
                        picPic.Refresh()
                        _refresh_redraw = False
                    End If

                    'zoom out
                Case Keys.Next, Keys.Subtract
                    unEdGraphicObject.ChangeZoomByValue(-1 * _max_value, -1 * _max_value, _max_value, _max_value, _mvarZoomRect)

                    'zoom in
                Case Keys.Prior, Keys.Add
                    unEdGraphicObject.ChangeZoomByValue(_max_value, _max_value, -1 * _max_value, -1 * _max_value, _mvarZoomRect)

                Case Keys.Down
                    ' Moving all four edges by the same step pans without changing the scale.
                    unEdGraphicObject.ChangeZoomByValue(0, -1 * _max_value, 0, -1 * _max_value, _mvarZoomRect)
                
                Case Keys.Up
                    unEdGraphicObject.ChangeZoomByValue(0, _max_value, 0, _max_value, _mvarZoomRect)
                
                Case Keys.Left
                    unEdGraphicObject.ChangeZoomByValue(-1 * _max_value, 0, -1 * _max_value, 0, _mvarZoomRect)
                
                Case Keys.Right
                    unEdGraphicObject.ChangeZoomByValue(_max_value, 0, _max_value, 0, _mvarZoomRect)
                
                Case Keys.Enter
                    'zoom all
                    unEdGraphicObject.ZoomAll(_mListOfTableNames, _mvarZoomRect)

                Case Else

                    _refresh_redraw = False

            End Select

            If _refresh_redraw = True Then
                Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
                picPic.Refresh()
            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:PreviewKeyDown", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' SourceCopy with no smoothing and nearest-neighbour sampling copies the bitmap pixel for
    ''' pixel, without blending.
    ''' </summary>
    Friend Sub Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        ' Tell the PictureBox control to perform its update.
        Try
            With e.Graphics
                .CompositingMode = Drawing2D.CompositingMode.SourceCopy
                .CompositingQuality = Drawing2D.CompositingQuality.AssumeLinear
                .SmoothingMode = Drawing2D.SmoothingMode.None
                .InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                .TextRenderingHint = Drawing.Text.TextRenderingHint.SystemDefault
                .PixelOffsetMode = Drawing2D.PixelOffsetMode.HighSpeed
            End With

            e.Graphics.DrawImageUnscaled(_mMemBmp, 0, 0)

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:Paint", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the view, a clone of the bitmap and the table lists from obj. Snap state, entered
    ''' vertexes and edited objects are not copied.
    ''' </summary>
    Friend Sub Copy(ByVal obj As unEdCanvas)
        Dim _stru As structCanvasTable

        If Not obj Is Nothing Then
            _mMemBmp = CType(obj._mMemBmp.Clone, Bitmap)
            _mvarZoomRect = obj._mvarZoomRect
            _mvarMarginXY = obj._mvarMarginXY
            _mdblScaleRate = obj._mdblScaleRate
            _mdblCurrentScale = obj._mdblCurrentScale

            ' When obj holds names they are added to this canvas's list; when it holds none, the
            ' list here is cleared.
            If obj._m_list_of_names.Count > 0 Then
                For i = 0 To obj._m_list_of_names.Count - 1
                    _m_list_of_names.Add(obj._m_list_of_names(i))
                Next
            Else
                _m_list_of_names.Clear()
            End If

            If obj._mListOfTableNames.Count > 0 Then
                For i = 0 To obj._mListOfTableNames.Count - 1

                    ' Each table entry is rebuilt field by field into the reused structure before
                    ' it is added.
                    With _stru
                        .DrawAsDefault = obj._mListOfTableNames(i).DrawAsDefault
                        .DrawDirectionArrow = obj._mListOfTableNames(i).DrawDirectionArrow
                        .DrawingPosition = obj._mListOfTableNames(i).DrawingPosition
                        .DrawVertexes = obj._mListOfTableNames(i).DrawVertexes
                        .Name = obj._mListOfTableNames(i).Name
                        .Show = obj._mListOfTableNames(i).Show
                        .SnapMouse = obj._mListOfTableNames(i).SnapMouse
                        .ThematicMapName = obj._mListOfTableNames(i).ThematicMapName

                        _mListOfTableNames.Add(_stru)
                    End With

                Next i
            Else
                _mListOfTableNames.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Names are compared case-sensitively. A name already present is not added again and raises no
    ''' event, but it still joins the shown-names list if show is True and it is missing there.
    ''' </summary>
    Friend Sub TableAdd(ByVal strTableName As String, _
                Optional ByVal show As Boolean = True, _
                Optional ByVal snap_mouse As Boolean = False, _
                Optional ByVal draw_vertex As Boolean = False, _
                Optional ByVal draw_default As Boolean = False, _
                Optional ByVal draw_direction_array As Boolean = False, _
                Optional ByVal thematic_name As String = "")
        Dim _candidate As New structCanvasTable
        Dim _exist As Boolean

        Try
            _exist = False

            With _candidate
                .Name = strTableName
                .Show = show
                .SnapMouse = snap_mouse
                .DrawVertexes = draw_vertex
                .DrawAsDefault = draw_default
                .DrawDirectionArrow = draw_direction_array
                .ThematicMapName = thematic_name
            End With

            For Each it In _mListOfTableNames
                If String.Equals(it.Name, strTableName) Then
                    _exist = True
                    Exit For
                End If

            Next

            If _exist = False Then
                _mListOfTableNames.Add(_candidate)
            End If

            If _m_list_of_names.Contains(strTableName) = False Then
                'jestli se bude zobrazovat
                If show = True Then
                    _m_list_of_names.Add(strTableName)
                End If
            End If

            If _exist = False Then RaiseEvent RefreshListOfTables(_mListOfTableNames)

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:TableAdd", ex, "", "unEd")
        End Try
    End Sub

    Friend Sub TableRemove(ByVal strTableName As String)
        Try
            If _mListOfTableNames.Count > 0 Then
                ' Leaving the loop right after Remove matters: going on would enumerate a list
                ' that has just changed, which throws. Only the first entry with the name is
                ' removed.
                For Each vn In _mListOfTableNames
                    If String.Equals(vn.Name, strTableName) Then
                        _mListOfTableNames.Remove(vn)
                        Exit For
                    End If
                Next
            End If

            If _m_list_of_names.Contains(strTableName) = True Then
                _m_list_of_names.Remove(strTableName)
            End If

            RaiseEvent RefreshListOfTables(_mListOfTableNames)

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:TableRemove", ex, "", "unEd")
        End Try


    End Sub


    ''' <summary>
    ''' Draws the bitmap at its own size into a new px_width × px_height bitmap, so a smaller target
    ''' crops and a larger one leaves the rest transparent. The caller owns the result.
    ''' </summary>
    Friend Function GetImage(ByVal px_width As Integer, ByVal px_height As Integer) As System.Drawing.Image
        Dim bmp As New Bitmap(px_width, px_height)
        Dim pac_img As Graphics = Graphics.FromImage(bmp)
        Dim pic_rect As Rectangle = Rectangle.FromLTRB(0, 0, _mMemBmp.Width, _mMemBmp.Height)

        pac_img.DrawImage(_mMemBmp, pic_rect)

        pac_img.Dispose()

        Return bmp

    End Function

    'zoom

    Friend Function GetNoPixelsInMM() As Double
        Return _mNoPixelsInMM
    End Function

    ''' <summary>
    ''' Fits the zoom rectangle to the px_width x px_height box, widening one axis around its centre.
    ''' A DemandedScale gives the rate instead: the status bar shows 1 : 10 x DemandedScale.
    ''' </summary>
    Private Sub ScaleRateRecalcul(ByVal px_width As Integer, ByVal px_height As Integer, ByVal hDc As Graphics, ByVal DemandedScale As Integer)
        Try
            Dim w As Double = _mvarZoomRect.Right - _mvarZoomRect.Left
            ' A rectangle given upright (the default, the screen's bounds) is turned map-up below.
            Dim h As Double = Math.Abs(_mvarZoomRect.Top - _mvarZoomRect.Bottom)
            ' A flat rectangle or an empty control leaves the scale and the rectangle as they
            ' were.
            If w <= 0 OrElse h <= 0 OrElse px_width <= 0 OrElse px_height <= 0 Then Exit Sub

            If DemandedScale > 0 Then
                _mdblScaleRate = _mNoPixelsInMM / DemandedScale
            Else
                ' The smaller of the two rates fits the whole rectangle. Example: 1000 × 500 units
                ' in 800 × 600 pixels gives min(0.8, 1.2) = 0.8.
                _mdblScaleRate = Math.Min(px_width / w, px_height / h)
            End If
            _mdblCurrentScale = 10 * _mNoPixelsInMM / _mdblScaleRate

            Dim cx As Double = (_mvarZoomRect.Left + _mvarZoomRect.Right) / 2
            Dim cy As Double = (_mvarZoomRect.Top + _mvarZoomRect.Bottom) / 2
            ' Half sizes from the control size at the new rate. Continuing the example: 500 and
            ' 375 around centre (500, 250) give Left 0, Top 625, Right 1000, Bottom -125, so the
            ' height grows and the width is kept.
            w = px_width / _mdblScaleRate / 2
            h = px_height / _mdblScaleRate / 2
            ' Top takes the larger Y, which makes the rectangle map-up with a negative Height.
            _mvarZoomRect = Rectangle.FromLTRB(CInt(cx - w), CInt(cy + h), CInt(cx + w), CInt(cy - h))
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:ScaleRateRecalcul", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Zooms to the extent of all tables given in the table list, then redraws.
    ''' </summary>
    Friend Sub PublicZoomAll(ByVal picPic As PictureBox)
        Try
            unEdGraphicObject.ZoomAll(_mListOfTableNames, _mvarZoomRect)
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:PublicZoomAll", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Zooms to the selected features of the shown tables, with a margin of a tenth and at least one
    ''' unit. Nothing selected leaves the view.
    ''' </summary>
    Friend Sub PublicZoomSelected(ByVal picPic As PictureBox)
        Try
            Dim ext As New clsExtends
            Dim found As Boolean = False
            For Each tbl As structCanvasTable In _mListOfTableNames
                ' Tables missing from objTables are skipped.
                If tbl.Show AndAlso objTables.ContainsKey(tbl.Name) Then
                    Dim lst As List(Of IFeature) = objTables(tbl.Name).GetSelectedFeatures
                    If lst IsNot Nothing Then
                        For Each f As IFeature In lst
                            ext.Enlarge(f.GraphicObject.Extends)
                            found = True
                        Next
                    End If
                End If
            Next
            If Not found Then Exit Sub

            ' Extents are multiplied by 100 into zoom-rectangle units, with Ymax as Top so the
            ' rectangle is map-up.
            _mvarZoomRect = Rectangle.FromLTRB(CInt(100 * ext.Xmin), CInt(100 * ext.Ymax), CInt(100 * ext.Xmax), CInt(100 * ext.Ymin))
            ' Example: a selection 20 × 5 map units becomes 2000 × 500, so m = 200, two map units
            ' on each side. A single point gets the floor of 100, one map unit.
            Dim m As Integer = Math.Max(100, Math.Max(_mvarZoomRect.Right - _mvarZoomRect.Left, _mvarZoomRect.Top - _mvarZoomRect.Bottom) \ 10)
            ' The same sign pattern as zooming out in MouseWheel, so the rectangle widens by m on
            ' each side.
            unEdGraphicObject.ChangeZoomByValue(-m, -m, m, m, _mvarZoomRect)
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:PublicZoomSelected", ex, "", "unEd")
        End Try
    End Sub

    Private Sub MouseDown_ZoomIn(ByVal picPic As PictureBox, ByVal x As Integer, ByVal y As Integer)
        ' A zero-size rectangle at the press marks a live drag; a width of -100 means none.
        _mHlpZoom = New Rectangle(x, y, 0, 0)
    End Sub

    Private Sub MouseDown_ZoomPan(ByVal picPic As PictureBox, ByVal x As Integer, ByVal y As Integer)
        ' Pans start the same way as zoom boxes, anchoring at the press pixel.
        _mHlpZoom = New Rectangle(x, y, 0, 0)
    End Sub

    Private Sub MouseMove_ZoomIn(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer)
        ' A width of -100 means no drag has started.
        If _mHlpZoom.Width = -100 Then Exit Sub
        ' A drag of exactly -100 pixels would read as no drag, so it is stored as -99.
        _mHlpZoom.Width = If(x - _mHlpZoom.X = -100, -99, x - _mHlpZoom.X)
        _mHlpZoom.Height = y - _mHlpZoom.Y
        ' Repainting from the bitmap wipes the previous box first. The box is normalised because
        ' DrawRectangle needs a positive width and height.
        g.DrawImageUnscaled(_mMemBmp, 0, 0)
        g.DrawRectangle(_mEditSimplePen, Math.Min(_mHlpZoom.Left, _mHlpZoom.Right), Math.Min(_mHlpZoom.Top, _mHlpZoom.Bottom), Math.Abs(_mHlpZoom.Width), Math.Abs(_mHlpZoom.Height))
    End Sub

    ''' <summary>
    ''' The dragged rectangle becomes the view; a click without a drag zooms in twice around it.
    ''' </summary>
    Private Sub MouseUp_ZoomIn(ByVal picPic As PictureBox)
        If _mHlpZoom.Width = -100 OrElse _mdblScaleRate = 0 Then Exit Sub
        Dim r As Rectangle = Rectangle.FromLTRB(Math.Min(_mHlpZoom.Left, _mHlpZoom.Right), Math.Min(_mHlpZoom.Top, _mHlpZoom.Bottom), _
                                                Math.Max(_mHlpZoom.Left, _mHlpZoom.Right), Math.Max(_mHlpZoom.Top, _mHlpZoom.Bottom))
        _mHlpZoom.Width = -100
        ' A click or a drag under 5 pixels is widened by a quarter of the control each way, so the
        ' box is about half the control and the view about half as wide.
        If r.Width < 5 OrElse r.Height < 5 Then r.Inflate(picPic.Width \ 4, picPic.Height \ 4)

        ' Pixels turn into units as Left + (pixel - margin) / scale, and for Y as Top minus the
        ' same term. Example: scale 0.5, Left 1000, Top 5000, box (100,40)-(300,140) gives 1200,
        ' 4920, 1600, 4720.
        _mvarZoomRect = Rectangle.FromLTRB(CInt(_mvarZoomRect.Left + (r.Left - _mvarMarginXY.X) / _mdblScaleRate), _
                                           CInt(_mvarZoomRect.Top - (r.Top - _mvarMarginXY.Y) / _mdblScaleRate), _
                                           CInt(_mvarZoomRect.Left + (r.Right - _mvarMarginXY.X) / _mdblScaleRate), _
                                           CInt(_mvarZoomRect.Top - (r.Bottom - _mvarMarginXY.Y) / _mdblScaleRate))
        Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
        picPic.Refresh()
    End Sub

    Private Sub MouseMove_ZoomPan(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer)
        If _mHlpZoom.Width = -100 Then Exit Sub
        ' Clearing to white blanks the strip that the shifted bitmap no longer covers.
        g.Clear(Color.White)
        g.DrawImageUnscaled(_mMemBmp, x - _mHlpZoom.X, y - _mHlpZoom.Y)
    End Sub

    Private Sub MouseUp_ZoomPan(ByVal picPic As PictureBox, ByVal x As Integer, ByVal y As Integer)
        If _mHlpZoom.Width = -100 OrElse _mdblScaleRate = 0 Then Exit Sub
        ' The map follows the pointer: a drag to the right moves the view to the left.
        _mvarZoomRect.Offset(CInt((_mHlpZoom.X - x) / _mdblScaleRate), CInt((y - _mHlpZoom.Y) / _mdblScaleRate))
        _mHlpZoom.Width = -100
        Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
        picPic.Refresh()
    End Sub

    'snap

    ''' <summary>
    ''' The closest vertex or edge of a snapping table within 5 pixels; with perpendicular snap, the
    ''' foot of the perpendicular from the last entered vertex to the snapped segment.
    ''' </summary>
    Private Sub MouseMove_Snap(ByVal g As Graphics, ByVal location As unEdPoint)
        Dim pt As New unEdPoint
        Dim index As Integer = -1
        Dim table_name As String = ""

        ' The snap is reset on every move, so a pointer leaving the tolerance loses it at once.
        _mSnapTableName = ""
        _mSnapIndex = -1
        _mSnapPoint.Copy(location)
        If _mdblScaleRate = 0 Then Exit Sub

        ' Five pixels in map units, as the zoom rectangle holds hundredths; at scale 0.5 that is
        ' 0.1.
        Dim tolerance As Double = 5 / (100 * _mdblScaleRate)
        Dim d As Double = GetClosestDistance(location, pt, index, table_name, tolerance, True)
        ' The distance may be signed, so its size is compared with the tolerance.
        If index < 0 OrElse Math.Abs(d) > tolerance Then Exit Sub
        _mSnapTableName = table_name
        _mSnapIndex = index
        _mSnapPoint.Copy(pt)

        Dim v As List(Of unEdPoint) = objTables(table_name).Features(index).GraphicObject.Vertexes
        ' Needs an entered vertex to drop the perpendicular from and a feature with at least one
        ' segment.
        If _mSnapModePerpendicular AndAlso _mHelpPolygon.Count > 0 AndAlso v.Count > 1 Then
            Dim seg As Integer = 0
            Dim best As Double = Double.MaxValue
            For i As Integer = 0 To v.Count - 2
                ' pt serves only as scratch here. The segment nearest the snapped point is the one
                ' the perpendicular is dropped onto.
                d = Math.Abs(PointToLineDistance(v(i), v(i + 1), _mSnapPoint, pt))
                If d < best Then
                    best = d
                    seg = i
                End If
            Next
            ' Projects the last entered vertex onto that segment's line and writes the foot into
            ' _mSnapPoint.
            PointToLineDistance(v(seg), v(seg + 1), _mHelpPolygon(_mHelpPolygon.Count - 1), _mSnapPoint)
        End If
    End Sub

    ''' <summary>
    ''' bRepaint is False when the mode handler has just drawn over the screen; the mark then goes on
    ''' top. Otherwise the screen is repainted from the bitmap only when a mark is to be drawn or
    ''' wiped.
    ''' </summary>
    Private Sub MouseMove_DrawSnap(ByVal g As Graphics, ByVal bRepaint As Boolean)
        ' Static, so it keeps, for this instance between moves, whether a mark is on the screen.
        Static bMarked As Boolean
        ' A repaint is needed only to wipe an old mark or before drawing a new one; with neither,
        ' the screen is left alone.
        If bRepaint AndAlso (bMarked OrElse _mSnapTableName.Length > 0) Then g.DrawImageUnscaled(_mMemBmp, 0, 0)
        bMarked = _mSnapTableName.Length > 0
        If bMarked Then
            Dim p As Point = UnitsToPixels(_mSnapPoint)
            ' A 10-pixel square centred on the snapped point.
            g.DrawRectangle(_mEditSimplePen, p.X - 5, p.Y - 5, 10, 10)
        End If
    End Sub

    Private Function UnitsToPixels(ByVal p As unEdPoint) As Point
        Dim px As Point
        unEdGraphicObject.RecalculateUnitsToPixels(p.X, p.Y, px.X, px.Y, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate)
        Return px
    End Function

    ''' <summary>
    ''' The snapped point when the pointer snaps, else a copy of p.
    ''' </summary>
    Private Function SnapOrPoint(ByVal p As unEdPoint) As unEdPoint
        ' A new point is returned, so callers may store or move it without changing _mSnapPoint.
        If _mSnapTableName.Length > 0 Then Return New unEdPoint(_mSnapPoint)
        Return New unEdPoint(p)
    End Function

    ''' <summary>
    ''' Repaints the screen from the bitmap and draws the rubber lines through the points.
    ''' </summary>
    Private Sub DrawRubberLines(ByVal g As Graphics, ByVal ParamArray pts() As unEdPoint)
        g.DrawImageUnscaled(_mMemBmp, 0, 0)
        ' With fewer than two points only the repaint happens, which wipes old rubber lines;
        ' DrawLines needs at least two.
        If pts.Length > 1 Then g.DrawLines(_mEditSimplePen, pts.Select(Function(q) UnitsToPixels(q)).ToArray())
    End Sub

    Private Function MouseMove_AddNew(ByVal g As Graphics, ByVal location As unEdPoint) As Boolean
        ' Returns False when nothing has been entered, so MouseMove_DrawSnap repaints on its own.
        If _mHelpPolygon.Count = 0 OrElse Not objTables.ContainsKey(_mEditedTable) Then Return False
        If objTables(_mEditedTable).FeatureType = enumFeatureType.Region Then
            ' For a region the rubber line also closes back to the first vertex.
            DrawRubberLines(g, _mHelpPolygon(_mHelpPolygon.Count - 1), SnapOrPoint(location), _mHelpPolygon(0))
        Else
            DrawRubberLines(g, _mHelpPolygon(_mHelpPolygon.Count - 1), SnapOrPoint(location))
        End If
        Return True
    End Function

    Private Function MouseMove_InfoMeasure(ByVal g As Graphics, ByVal location As unEdPoint, ByVal info_status As ToolStripStatusLabel) As Boolean
        If _mHelpPolygon.Count = 0 Then Return False
        Dim c As unEdPoint = SnapOrPoint(location)
        DrawRubberLines(g, _mHelpPolygon(_mHelpPolygon.Count - 1), c)
        ' Live length: the entered polyline plus the segment to the pointer or the snapped point.
        info_status.Text = String.Format("L={0:f2}", LengthOfPolyline(_mHelpPolygon) + PointToPointDistance(_mHelpPolygon(_mHelpPolygon.Count - 1), c))
        Return True
    End Function

    Private Function MouseMove_SelectByPolygon(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer) As Boolean
        If _mHelpPolygon.Count = 0 Then Return False
        Dim c As New unEdPoint
        ' Here the raw pointer is used, without snapping, as in MouseUp_SelectByPolygon.
        unEdGraphicObject.RecalculatePixelsToUnits(x, y, c.X, c.Y, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate)
        DrawRubberLines(g, _mHelpPolygon(_mHelpPolygon.Count - 1), c, _mHelpPolygon(0))
        Return True
    End Function

    Private Function MouseMove_SelectedMove(ByVal g As Graphics, ByVal location As unEdPoint) As Boolean
        If _mHelpPolygon.Count = 0 Then Return False
        ' The line runs from the base point to the pointer.
        DrawRubberLines(g, _mHelpPolygon(0), SnapOrPoint(location))
        Return True
    End Function

    ''' <summary>
    ''' While a vertex is chosen, rubber lines join its neighbours to the pointer.
    ''' </summary>
    Private Function MouseMove_Edit(ByVal g As Graphics, ByVal location As unEdPoint) As Boolean
        ' Only the first edited object with a chosen vertex is drawn. An end vertex has one
        ' neighbour, so choosing vertex 0 of three links the pointer only to vertex 1.
        For Each eo As structEditedObject In _mListOfEditedObjects
            If eo.EditedVertex > -1 Then
                Dim v As List(Of unEdPoint) = eo.GraphicObject.Vertexes
                Dim pts As New List(Of unEdPoint)
                If eo.EditedVertex > 0 Then pts.Add(v(eo.EditedVertex - 1))
                pts.Add(SnapOrPoint(location))
                If eo.EditedVertex < v.Count - 1 Then pts.Add(v(eo.EditedVertex + 1))
                DrawRubberLines(g, pts.ToArray())
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The closest feature of the shown tables within 5 pixels: its properties are shown and it is
    ''' highlighted in every plan. A click beside every feature clears the property grid.
    ''' </summary>
    Private Sub MouseUp_FeatureInfo(ByVal picPic As PictureBox, ByVal pozice As unEdPoint)
        Dim pt As New unEdPoint
        Dim index As Integer = -1
        Dim table_name As String = ""
        If _mdblScaleRate = 0 Then Exit Sub
        Dim tolerance As Double = 5 / (100 * _mdblScaleRate)
        ' Looks through the shown tables. A missing unEdMDIForm makes the DirectCast throw, and
        ' MouseUp's handler logs the exception.
        Dim d As Double = GetClosestDistance(pozice, pt, index, table_name, tolerance, False, True)
        If index > -1 AndAlso Math.Abs(d) <= tolerance Then
            unEdProperiesEditor.TableName = table_name
            unEdProperiesEditor.FeatureIndex = index
            unEdProperiesEditor.FillPropertyGrid()
            DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicSetJustEditedObject(table_name, index, True)
        Else
            unEdProperiesEditor.ClearPropertyGrid()
        End If
    End Sub

    ''' <summary>
    ''' A left click adds a vertex and shows the length so far; a right click (NaN) ends the
    ''' measure, adding the area when it has three vertexes.
    ''' </summary>
    Private Sub MouseUp_InfoMeasure(ByVal picPic As PictureBox, ByVal pozice As unEdPoint, ByVal info_status As ToolStripStatusLabel)
        ' A NaN X marks the right click that ends the measure.
        If Double.IsNaN(pozice.X) Then
            ' Area needs at least three vertexes and is appended to the length text. The vertexes
            ' are then dropped, so the next click starts a new measure.
            If _mHelpPolygon.Count > 2 Then info_status.Text &= String.Format(" A={0:f2}", AreaOfPolygon(_mHelpPolygon))
            _mHelpPolygon.Clear()
        Else
            ' Each left click adds a vertex, snapped when the pointer snaps.
            _mHelpPolygon.Add(SnapOrPoint(pozice))
            info_status.Text = String.Format("L={0:f2}", LengthOfPolyline(_mHelpPolygon))
        End If
        Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
        picPic.Refresh()
    End Sub

    ''' <summary>
    ''' Select toggles the clicked feature. Tree up or down selects it with all features up or down
    ''' the network from it. Between takes a first feature, and the second click selects both with
    ''' the features between them.
    ''' </summary>
    Private Sub MouseUp_Select(ByVal picPic As PictureBox, ByVal pozice As unEdPoint)
        Dim pt As New unEdPoint
        Dim index As Integer = -1
        Dim table_name As String = ""
        If _mdblScaleRate = 0 Then Exit Sub
        Dim tolerance As Double = 5 / (100 * _mdblScaleRate)
        Dim d As Double = GetClosestDistance(pozice, pt, index, table_name, tolerance, False, True)
        ' A click farther than five pixels from any feature does nothing.
        If index < 0 OrElse Math.Abs(d) > tolerance Then Exit Sub

        Dim f As IFeature = objTables(table_name).Features(index)
        Dim lst As List(Of IFeature) = Nothing
        Select Case _mvarWorkingMode
            Case enumWorkingMode.wmSelectTreeUp, enumWorkingMode.wmSelectTreeDown
                lst = GetNetworkFeatures(f, _mvarWorkingMode = enumWorkingMode.wmSelectTreeUp)
            Case enumWorkingMode.wmSelectBetween
                ' The first click of a pair is only stored and redrawn; the second does the work.
                If _mFirstSelectedIndex < 0 Then
                    _mFirstSelectedTable = table_name
                    _mFirstSelectedIndex = index
                    Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
                    picPic.Refresh()
                    Exit Sub
                End If
                Dim first As IFeature = objTables(_mFirstSelectedTable).Features(_mFirstSelectedIndex)
                _mFirstSelectedTable = ""
                _mFirstSelectedIndex = -1
                ' Both lists hold their starting features, so on a connected chain the
                ' intersection keeps both ends. With A → B → C and first A, second C, the features
                ' down from A and up from C are both {A, B, C}.
                lst = GetNetworkFeatures(first, False).Intersect(GetNetworkFeatures(f, True)).ToList()
                ' When the second feature lies the other way round from the first, the first try
                ' is empty, so the directions are swapped. When neither way connects, nothing is
                ' selected but the first pick is still cleared.
                If lst.Count = 0 Then lst = GetNetworkFeatures(first, True).Intersect(GetNetworkFeatures(f, False)).ToList()
            Case Else
                ' Plain select toggles the feature, whereas network and between selection only add
                ' to the selection.
                f.Selected = Not f.Selected
        End Select
        If lst IsNot Nothing Then
            For Each lf As IFeature In lst
                lf.Selected = True
            Next
        End If
        DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
    End Sub

    ''' <summary>
    ''' The feature with every feature reached from it up (or down) the network.
    ''' </summary>
    Private Function GetNetworkFeatures(ByVal f As IFeature, ByVal upstream As Boolean) As List(Of IFeature)
        ' The list is both the queue and the visited set. The Contains test stops loops in the
        ' network, and every feature reached must be a clsFeature or the DirectCast throws.
        Dim lst As New List(Of IFeature) From {f}
        Dim i As Integer = 0
        While i < lst.Count
            Dim cf As clsFeature = DirectCast(lst(i), clsFeature)
            For Each nf As IFeature In If(upstream, cf.GetNextUpstreamFeatures(), cf.GetNextDownstreamFeatures())
                If Not lst.Contains(nf) Then lst.Add(nf)
            Next
            i += 1
        End While
        Return lst
    End Function

    ''' <summary>
    ''' Left clicks add the polygon's vertexes; a right click (NaN) selects the features of the
    ''' shown tables that lie wholly inside it.
    ''' </summary>
    Private Sub MouseUp_SelectByPolygon(ByVal picPic As PictureBox, ByVal pozice As unEdPoint)
        If Not Double.IsNaN(pozice.X) Then
            _mHelpPolygon.Add(New unEdPoint(pozice))
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
            Exit Sub
        End If

        ' Fewer than three vertexes make no polygon; they are dropped and nothing is selected.
        If _mHelpPolygon.Count > 2 Then
            For Each tbl As structCanvasTable In _mListOfTableNames
                If tbl.Show AndAlso objTables.ContainsKey(tbl.Name) Then
                    For Each f As IFeature In objTables(tbl.Name).Features
                        ' Only enabled features lying wholly inside are added, and the existing
                        ' selection is kept.
                        If f.Enabled AndAlso PolygonContainsPolyline(_mHelpPolygon, f.GraphicObject.Vertexes) Then f.Selected = True
                    Next
                End If
            Next
        End If
        _mHelpPolygon.Clear()
        DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
    End Sub

    ''' <summary>
    ''' The first click takes the base point, the second moves the selected features of the shown
    ''' tables by the difference; the move ends the mode.
    ''' </summary>
    Private Sub MouseUp_SelectedMove(ByVal picPic As PictureBox, ByVal pozice As unEdPoint)
        If _mHelpPolygon.Count = 0 Then
            _mHelpPolygon.Add(SnapOrPoint(pozice))
            Exit Sub
        End If

        Dim target As unEdPoint = SnapOrPoint(pozice)
        ' Example: base (10, 10) and target (12, 7) give dx = 2, dy = -3.
        Dim dx As Double = target.X - _mHelpPolygon(0).X
        Dim dy As Double = target.Y - _mHelpPolygon(0).Y
        ' Cleared before the move, so the next click after the mode is set again starts with a new
        ' base point.
        _mHelpPolygon.Clear()
        For Each tbl As structCanvasTable In _mListOfTableNames
            If tbl.Show AndAlso objTables.ContainsKey(tbl.Name) Then
                Dim lst As List(Of IFeature) = objTables(tbl.Name).GetSelectedFeatures
                If lst IsNot Nothing Then
                    For Each f As IFeature In lst
                        Dim go As IGraphicObject = f.GraphicObject
                        ' Index -1 stands for the object itself, and 0 and above for its parts, so
                        ' every vertex list of the object is shifted.
                        For i As Integer = -1 To go.NumberOfParts - 1
                            For Each q As unEdPoint In If(i < 0, go, go.Part(i)).Vertexes
                                q.X += dx
                                q.Y += dy
                            Next
                        Next
                        ' The shifted vertexes are written back to the feature.
                        SetValueOfGraphicObjectVertexes(go.Vertexes, f, True)
                    Next
                End If
            End If
        Next
        RaiseEvent ReSetWorkingMode(enumWorkingMode.wmNoMode)
        DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
    End Sub

    'add

    ''' <summary>
    ''' Starts a new feature: the vertexes entered so far are dropped.
    ''' </summary>
    Friend Sub AddNew(ByVal picPic As PictureBox)
        ' Unlike Escape elsewhere, it keeps the objects in edit.
        AddStorno(picPic, False)
    End Sub

    Friend Sub AddNewCorrectGraphicObjectType(ByVal graphic_object_type As enumGraphicObjectType)
        _mAddGraphicObjectType = graphic_object_type
    End Sub

    ''' <summary>
    ''' Drops the feature being entered and, with ClearEdited, the objects in edit.
    ''' </summary>
    Friend Sub AddStorno(ByVal picPic As PictureBox, ByVal ClearEdited As Boolean)
        Try
            _mHelpPolygon.Clear()
            _mFromFeature = ""
            _mFromFeatureID = ""
            _mToFeature = ""
            _mToFeatureID = ""
            ' Connections are dropped too, so a new line starts with no end links.
            If ClearEdited Then _mListOfEditedObjects.Clear()
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:AddStorno", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' The type chosen on the add toolbar, or the edited table's default where it does not fit.
    ''' </summary>
    Private Function GetAddGraphicObjectType() As enumGraphicObjectType
        ' A style is built for the chosen type only to read its feature type; None or a mismatch
        ' gives the table's default type.
        Dim st As IGraphicObjectStyle = CreateNewGraphicObjectStyle(_mAddGraphicObjectType)
        If st IsNot Nothing AndAlso st.FeatureType = objTables(_mEditedTable).FeatureType Then Return _mAddGraphicObjectType
        Return GetDefaultGraphicObjectType(objTables(_mEditedTable).FeatureType)
    End Function

    ''' <summary>
    ''' Adds a vertex; a line remembers the point features its first and last vertexes snap to. A
    ''' point or text is inserted at once, a rectangle or ellipse at its second corner.
    ''' </summary>
    Private Sub MouseUp_AddNew(ByVal picPic As PictureBox, ByVal pozice As unEdPoint)
        If Not objTables.ContainsKey(_mEditedTable) Then Exit Sub
        If objTables(_mEditedTable).FeatureType = enumFeatureType.Edge Then
            ' Every click recomputes To from the current snap onto a point feature. The first
            ' click also copies it to From, so after the last vertex To holds the last click's
            ' link.
            _mToFeature = ""
            _mToFeatureID = ""
            If _mSnapTableName.Length > 0 AndAlso objTables(_mSnapTableName).FeatureType = enumFeatureType.Point Then
                _mToFeature = _mSnapTableName
                _mToFeatureID = objTables(_mSnapTableName).Features(_mSnapIndex).sellaTiaID
            End If
            If _mHelpPolygon.Count = 0 Then
                _mFromFeature = _mToFeature
                _mFromFeatureID = _mToFeatureID
            End If
        End If
        _mHelpPolygon.Add(SnapOrPoint(pozice))

        Dim got As enumGraphicObjectType = GetAddGraphicObjectType()
        ' Types at or before enumText need one vertex and are inserted at the first click; box and
        ' ellipse take the second. Lines and polygons wait for AddInsert.
        If (_mHelpPolygon.Count = 1 AndAlso got <= enumGraphicObjectType.enumText) OrElse _
           (_mHelpPolygon.Count = 2 AndAlso (got = enumGraphicObjectType.BOX OrElse got = enumGraphicObjectType.ELLIPSE)) Then
            AddInsert()
            DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
        Else
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Inserts the entered vertexes as a new feature of the edited table, with the chosen sub type
    ''' and, for a line, its end connections; its attributes are then shown for entry. A text asks
    ''' for its text; a line needs two vertexes and a polygon three.
    ''' </summary>
    Friend Sub AddInsert()
        Try
            If _mHelpPolygon.Count = 0 OrElse Not objTables.ContainsKey(_mEditedTable) Then Exit Sub
            Dim tbl As clsFeatureTable = objTables(_mEditedTable)
            Dim got As enumGraphicObjectType = GetAddGraphicObjectType()
            ' A line needs two vertexes and a polygon three; otherwise the vertexes stay so input
            ' can go on.
            If (tbl.FeatureType = enumFeatureType.Edge AndAlso _mHelpPolygon.Count < 2) OrElse _
               (got = enumGraphicObjectType.enumPolygon AndAlso _mHelpPolygon.Count < 3) Then Exit Sub

            Dim f As IFeature = New clsFeature(New clsGraphicObject(got, _mHelpPolygon))
            ' The vertexes are cleared before the text prompt, so a cancelled or empty text drops
            ' the whole feature.
            _mHelpPolygon.Clear()
            If tbl.FeatureType = enumFeatureType.enumText Then
                ' A copy of the table's default style, so the entered text does not change the
                ' default.
                Dim st As IGraphicObjectTextStyle = clsFeature.GetCopyOfStyle(tbl.DefaultStyle)
                st.Text = InputBox(tbl.Description, , st.Text)
                If st.Text.Length = 0 Then Exit Sub
                f.Style = st
            End If
            f.SubType = _mEditedSubType
            If tbl.FeatureType = enumFeatureType.Edge Then
                f.FromConnection = New clsFeatureConnection(_mFromFeature, _mFromFeatureID)
                f.ToConnection = New clsFeatureConnection(_mToFeature, _mToFeatureID)
            End If
            tbl.FeatureAdd(f)

            _mJustEditedTable = _mEditedTable
            ' Index is read after FeatureAdd, which places the feature in the table.
            _mJustEditedIndex = f.Index
            unEdProperiesEditor.TableName = _mEditedTable
            unEdProperiesEditor.FeatureIndex = f.Index
            unEdProperiesEditor.FillPropertyGrid()
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdCanvas:AddInsert", ex, "", "unEd")
        End Try
    End Sub

    'delete and edit

    Private Sub MouseUp_Delete(ByVal picPic As PictureBox, ByVal pozice As unEdPoint)
        Dim pt As New unEdPoint
        Dim index As Integer = -1
        If Not objTables.ContainsKey(_mEditedTable) OrElse _mdblScaleRate = 0 Then Exit Sub
        Dim tolerance As Double = 5 / (100 * _mdblScaleRate)
        ' Only the edited table is searched, unlike info and select, which search every shown
        ' table.
        Dim d As Double = objTables(_mEditedTable).GetClosestDistance(pozice, tolerance, pt, index, False)
        If index > -1 AndAlso Math.Abs(d) <= tolerance Then
            ' As for the selected rows in SetEdited, a deleted feature is only disabled.
            objTables(_mEditedTable).Features(index).Enabled = False
            DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Clicks work on the vertexes of the objects in edit; any other click takes the clicked feature
    ''' of the edited table into edit instead.
    ''' </summary>
    Private Sub MouseUp_Edit(ByVal picPic As PictureBox, ByVal pozice As unEdPoint)
        Dim pt As New unEdPoint
        Dim index As Integer = -1
        ' Vertex work comes first; only a click that neither moves nor chooses a vertex picks a
        ' feature.
        If MouseUp_Edit_Vertex(picPic, pozice) Then Exit Sub
        If Not objTables.ContainsKey(_mEditedTable) OrElse _mdblScaleRate = 0 Then Exit Sub
        Dim tolerance As Double = 5 / (100 * _mdblScaleRate)
        Dim d As Double = objTables(_mEditedTable).GetClosestDistance(pozice, tolerance, pt, index, False)
        If index > -1 AndAlso Math.Abs(d) <= tolerance Then
            ' The clicked feature replaces any objects already in edit.
            _mListOfEditedObjects.Clear()
            SetEdited(_mEditedTable, _mEditedSubType, index)
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' A chosen vertex moves to the click; else a click within 5 pixels of a vertex of an object in
    ''' edit chooses it. Returns False when the click did neither.
    ''' </summary>
    Private Function MouseUp_Edit_Vertex(ByVal picPic As PictureBox, ByVal pozice As unEdPoint) As Boolean
        If _mdblScaleRate = 0 Then Return False
        Dim tolerance As Double = 5 / (100 * _mdblScaleRate)
        For i As Integer = 0 To _mListOfEditedObjects.Count - 1
            Dim eo As structEditedObject = _mListOfEditedObjects(i)
            If eo.EditedVertex > -1 Then
                ' A chosen vertex goes to the snapped point, or the click, and the choice is
                ' cleared.
                eo.GraphicObject.Vertex(eo.EditedVertex) = SnapOrPoint(pozice)
                eo.EditedVertex = -1
            Else
                For v As Integer = 0 To eo.GraphicObject.NumberOfVertexes - 1
                    ' Choosing compares the raw click, not the snap, with each vertex, and takes
                    ' the first vertex within five pixels.
                    If PointToPointDistance(eo.GraphicObject.Vertex(v), pozice) <= tolerance Then
                        eo.EditedVertex = v
                        Exit For
                    End If
                Next
                ' An object with no vertex near the click is not written back, and the next object
                ' is tried.
                If eo.EditedVertex < 0 Then Continue For
            End If
            ' The changed copy is stored back so the list keeps EditedVertex. Only one object is
            ' handled per click.
            _mListOfEditedObjects(i) = eo
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
            Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The first click takes the first feature, the second the second, and the tool of the working
    ''' mode then runs on the two.
    ''' </summary>
    Private Sub MouseUp_SpecEdit_FirstSecond(ByVal picPic As PictureBox, ByVal pozice As unEdPoint)
        Dim pt As New unEdPoint
        Dim index As Integer = -1
        Dim table_name As String = ""
        If _mdblScaleRate = 0 Then Exit Sub
        Dim tolerance As Double = 5 / (100 * _mdblScaleRate)
        Dim d As Double = GetClosestDistance(pozice, pt, index, table_name, tolerance, False, True)
        If index < 0 OrElse Math.Abs(d) > tolerance Then Exit Sub
        If _mFirstSelectedIndex < 0 Then
            _mFirstSelectedTable = table_name
            _mFirstSelectedIndex = index
            ' Stores where the first feature was hit; the tools use it to choose a crossing or an
            ' end.
            _mFirstSelectedPoint.Copy(pt)
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
        Else
            _mSecondSelectedTable = table_name
            _mSecondSelectedIndex = index
            SpecEditFirstSecond()
            ' Both picks are reset after the tool runs, so a third click starts a new pair.
            _mFirstSelectedIndex = -1
            _mSecondSelectedIndex = -1
            DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Works on the first selected line with the second feature. Trim cuts the line at the crossing
    ''' nearest the first click and keeps the clicked part; cut splits it there into two features of
    ''' its table, the new one taking the attributes and the To connection. Extend draws the end
    ''' nearer the click on along its last segment to the nearest crossing with the second feature.
    ''' Join appends a second line of the same table at the ends that are nearest, the first taking
    ''' its far connection, and deletes it.
    ''' </summary>
    Friend Sub SpecEditFirstSecond()
        Try
            ' Two distinct picks are needed, and the first must be a line; the same feature twice
            ' does nothing.
            If _mFirstSelectedIndex < 0 OrElse _mSecondSelectedIndex < 0 Then Exit Sub
            Dim tbl As clsFeatureTable = objTables(_mFirstSelectedTable)
            Dim f As IFeature = tbl.Features(_mFirstSelectedIndex)
            Dim s As IFeature = objTables(_mSecondSelectedTable).Features(_mSecondSelectedIndex)
            If tbl.FeatureType <> enumFeatureType.Edge OrElse f Is s Then Exit Sub
            ' A copy, so the vertexes can be cut, reversed or extended before anything is written
            ' back to the feature.
            Dim v As List(Of unEdPoint) = GetHardCopyOfListOfVertexes(f.GraphicObject.Vertexes)
            Dim w As List(Of unEdPoint) = s.GraphicObject.Vertexes
            ' A polygon gets its first vertex appended so its closing edge also counts for
            ' crossings.
            If s.GraphicObject.Type = enumGraphicObjectType.enumPolygon Then w = w.Concat({w(0)}).ToList
            Dim tmp As New unEdPoint
            Select Case _mvarWorkingMode
                Case enumWorkingMode.wmEditLineTrim, enumWorkingMode.wmEditCut
                    Dim ips As List(Of unEdPoint) = IntersectionOfTwoPolylines(v, w)
                    If ips.Count = 0 Then Exit Sub
                    ' Of several crossings, the one nearest the first click is used.
                    Dim ip As unEdPoint = ips.OrderBy(Function(q) PointToPointDistance(q, _mFirstSelectedPoint)).First
                    Dim V0 As New List(Of unEdPoint), V1 As New List(Of unEdPoint)
                    DivideListOfVertexesIntoTwo(v, ip, V0, V1)
                    ' A crossing at an end vertex leaves a part with one vertex, which is not a
                    ' line, so nothing changes.
                    If V0.Count < 2 OrElse V1.Count < 2 Then Exit Sub
                    If _mvarWorkingMode = enumWorkingMode.wmEditLineTrim Then
                        ' Trim keeps the part on the clicked side of the crossing.
                        Dim keep_start As Boolean = PointToPolylineDistance(V0, _mFirstSelectedPoint, tmp) <= PointToPolylineDistance(V1, _mFirstSelectedPoint, tmp)
                        SetValueOfGraphicObjectVertexes(If(keep_start, V0, V1), f, True)
                    Else
                        ' Cut gives the new feature the part after the crossing, with a copy of
                        ' the style, the sub type and the To link. The original keeps the first
                        ' part and loses its To link.
                        Dim g As IFeature = New clsFeature(New clsGraphicObject(f.GraphicObject.Type, V1))
                        g.Style = clsFeature.GetCopyOfStyle(f.Style)
                        g.SubType = f.SubType
                        g.ToConnection = f.ToConnection
                        tbl.FeatureAdd(g)
                        If g Is Nothing Then Exit Sub
                        DirectCast(g, clsFeature).CopyAttributesData(f.DataRow)
                        f.ToConnection = Nothing
                        SetValueOfGraphicObjectVertexes(V0, f, True)
                    End If
                Case enumWorkingMode.wmEditLineExtend
                    ' The line is reversed when needed so the end to extend is always last, and
                    ' reversed back afterwards.
                    Dim at_start As Boolean = PointToPointDistance(v(0), _mFirstSelectedPoint) < PointToPointDistance(v(v.Count - 1), _mFirstSelectedPoint)
                    If at_start Then v.Reverse()
                    Dim a0 As unEdPoint = v(v.Count - 2), a1 As unEdPoint = v(v.Count - 1)
                    Dim best As unEdPoint = Nothing
                    For j As Integer = 0 To w.Count - 2
                        Dim ip As New unEdPoint
                        ' the crossing of the lines must lie on the segment and ahead of the end
                        If IntersectionOfTwoLines(a0, a1, w(j), w(j + 1), ip, True, False) AndAlso Math.Abs(PointToLineDistance(w(j), w(j + 1), ip, tmp)) < 0.001 _
                           AndAlso (ip.X - a1.X) * (a1.X - a0.X) + (ip.Y - a1.Y) * (a1.Y - a0.Y) > 0 Then
                            If best Is Nothing OrElse PointToPointDistance(a1, ip) < PointToPointDistance(a1, best) Then best = ip
                        End If
                    Next
                    If best Is Nothing Then Exit Sub
                    ' The last vertex moves onto the crossing, so the last segment lengthens
                    ' without a new vertex.
                    v(v.Count - 1) = best
                    If at_start Then v.Reverse()
                    SetValueOfGraphicObjectVertexes(v, f, True)
                Case enumWorkingMode.wmEditJoin
                    If Not String.Equals(_mFirstSelectedTable, _mSecondSelectedTable) Then Exit Sub
                    Dim ends() As unEdPoint = {w(0), w(w.Count - 1)}
                    ' If the start of the first line is nearer the second line, it is turned
                    ' round, connections included, so the join is always at its end.
                    If ends.Min(Function(q) PointToPointDistance(v(0), q)) < ends.Min(Function(q) PointToPointDistance(v(v.Count - 1), q)) Then
                        DirectCast(f, clsFeature).SwapConnections()
                        v.Reverse()
                    End If
                    ' When the first line's end is nearer the second line's end, the second line
                    ' is walked backward, and its start becomes the far end whose link is taken.
                    Dim reversed As Boolean = PointToPointDistance(v(v.Count - 1), ends(1)) < PointToPointDistance(v(v.Count - 1), ends(0))
                    Dim w2 As List(Of unEdPoint) = GetHardCopyOfListOfVertexes(w)
                    If reversed Then w2.Reverse()
                    ' A shared joint within 0.001 is kept once, not twice.
                    If PointToPointDistance(v(v.Count - 1), w2(0)) < 0.001 Then w2.RemoveAt(0)
                    v.AddRange(w2)
                    SetValueOfGraphicObjectVertexes(v, f, True)
                    f.ToConnection = If(reversed, s.FromConnection, s.ToConnection)
                    ' The joined line is only disabled, as deletion is elsewhere.
                    s.Enabled = False
            End Select
            ' Reached after any tool that did not exit early, so the table's extent matches the
            ' changed geometry.
            tbl.ExtendsRefresh()
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:SpecEditFirstSecond", ex, "", "unEd")
        End Try
    End Sub

End Class
