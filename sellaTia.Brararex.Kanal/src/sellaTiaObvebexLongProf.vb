''' <summary>
''' Builds and shows an elevation-against-stationing drawing for an ordered list of features passed
''' to OpenLongProf, and lets the user rewrite node and line levels along a chosen range of it.
''' OpenLongProf walks the list from the downstream node of the first feature at stationing 0 and
''' fills _mNodes, _mLines and _mCrossing in step, so that line i sits between nodes i and i + 1;
''' AdjustConnectionPoints and AdjustWaterLevelPoints then join their geometry by those indices.
''' Redraw maps profile units to pixels through _mvarZoomRect, _mdblScaleRate and _mLongLatScale and
''' renders into the screen-sized _mBmp. picPic_Paint copies that bitmap and adds hover, range and
''' preview overlays, so zoom, pan or data changes need Redraw before Invalidate, while hover
''' changes need only Invalidate. A level tool chosen on the toolbar takes its range from cbStart
''' and cbEnd, and btnApply runs it through sellaTiaObvebexAttributes and then reloads the profile
''' from the same list.
''' </summary>
Friend Class sellaTiaObvebexLongProf

    ''' <summary>
    ''' crossing_point_index indexes sellaTiaObvebexMain.ListOfCrossingPoints, or is -1 for a side
    ''' connection at a node. region holds the two corners built by FillCrossingRegion.
    ''' </summary>
    Private Structure structCrossing
        Dim crossing_point_index As Integer
        ''' <summary>
        ''' Horizontal centre of the crossing box in profile stationing; FillCrossingRegion spreads
        ''' the box half its width to each side of this value.
        ''' </summary>
        Dim stationing As Single
        Dim region As List(Of PointF)
    End Structure

    ''' <summary>
    ''' One record type serves both _mNodes and _mLines. For a node, stationing is its position
    ''' along the profile, region holds eight outline points and water_level starts with two points
    ''' that AdjustWaterLevelPoints grows to four. For a line, stationing holds the line's length
    ''' rather than a position, region holds four points and water_level two.
    ''' </summary>
    Private Structure structLongProfNode
        Dim stationing As Single
        Dim sellatia_id As String
        ''' <summary>
        ''' Name of the feature's parent table; drawing style, status text, click handling and every
        ''' level tool branch on whether it equals "k_usek".
        ''' </summary>
        Dim table As String
        Dim region As List(Of PointF)
        Dim water_level As List(Of PointF)
        ''' <summary>
        ''' True when the node feature has SubType 199; DrawNode then outlines the node with the
        ''' dotted axes pen instead of black.
        ''' </summary>
        Dim is_fictive As Boolean
    End Structure

    'List of Usek for long profile
    Private _mListOfUsek As List(Of TypeLib.IFeature)
    'List of Node & Lines
    Private _mNodes As New List(Of structLongProfNode)
    ''' <summary>
    ''' Entry i of _mLines corresponds to _mListOfUsek(i) and lies between _mNodes(i) and _mNodes(i
    ''' + 1), so after OpenLongProf _mNodes holds exactly one entry more than _mLines; many methods
    ''' index across these lists on that basis.
    ''' </summary>
    Private _mLines As New List(Of structLongProfNode)
    'List of crossing points
    Private _mCrossing As New List(Of structCrossing)

    'runtime zoom informations
    Private _mvarZoomRect As RectangleF
    ''' <summary>
    ''' Pixel offset added by RecalculateUnitsToPixels and subtracted by RecalculatePixelsToUnits;
    ''' Redraw also shifts its clip rectangle by it.
    ''' </summary>
    Private _mvarMarginXY As PointF
    'runtime scale rate
    Private _mdblScaleRate As Double
    ''' <summary>
    ''' Per-axis pixels-per-unit candidates; ScaleRateRecalcul compares them to choose
    ''' _mdblScaleRate and then reuses both fields for elevation or stationing spans, so after a
    ''' Redraw they no longer hold scale rates.
    ''' </summary>
    Private _mdblScaleRateX As Double
    Private _mdblScaleRateY As Double
    ''' <summary>
    ''' Lowest node invert and highest node terrain found by ZoomAll; the grid spans them and every
    ''' node axis runs from _mMaxH down to _mMinH.
    ''' </summary>
    Private _mMinH As Single
    Private _mMaxH As Single
    ''' <summary>
    ''' Horizontal compression factor: one horizontal pixel covers _mLongLatScale times as many
    ''' units as one vertical pixel, which exaggerates elevations. The constructor replaces this
    ''' initial 20 with 10, and toolLongLatScale can set any positive integer.
    ''' </summary>
    Private _mLongLatScale As Integer = 20
    'runtime Bitmap for repaint screen
    Private _mBmp As Bitmap
    'hlp pointt
    Private _mHlpPoint As Point

    'mouse point
    Private _mSelectedIndexOfNode As Integer = -1
    ''' <summary>
    ''' Hover results from picPic_MouseMove; -1 means nothing is under the pointer, and picPic_Paint
    ''' highlights any index that is not -1.
    ''' </summary>
    Private _mSelectedIndexOfLine As Integer = -1
    Private _mSelectedIndexOfCrossing As Integer = -1

    'prepared to run with function
    Private _mStartIndex As Integer = -1
    ''' <summary>
    ''' Node indices bounding the range for the level tools; the combo handlers keep _mStartIndex
    ''' below _mEndIndex, and -1 turns off both the range highlight and the preview in picPic_Paint.
    ''' </summary>
    Private _mEndIndex As Integer = -1

    'pen for drawing nodes and leges
    Private _mAxesPen As Pen
    ''' <summary>
    ''' 10-pixel font shared by grid labels, node labels and preview texts.
    ''' </summary>
    Private _mTextFont As Font

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _mAxesPen = New Pen(Color.Brown, 1)
        ' The dotted axes pen is shared: node axes, fictive nodes and lines from tables other than
        ' k_usek use it, and the preview methods recolour it briefly and then restore its colour.
        _mAxesPen.DashStyle = Drawing2D.DashStyle.Dot
        _mTextFont = New Drawing.Font("Arial Narrow", 10, GraphicsUnit.Pixel)
        ' The bitmap is sized to the whole screen once, so resizing the form never reallocates it;
        ' Redraw clips its drawing to the picPic area.
        _mBmp = New Bitmap(My.Computer.Screen.Bounds.Width, My.Computer.Screen.Bounds.Height)
        _mLongLatScale = 10

        'change grid combo
        toolComboBoxGrid.Items.Clear()
        ' Item order matters: Redraw draws the grid only when index 0 is selected, and
        ' OpenLongProf selects index 1 when nothing is selected yet.
        toolComboBoxGrid.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("show"))
        toolComboBoxGrid.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("do_not_show"))

    End Sub

    Private Sub sellaTiaObvebexLongProf_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The caption is saved before UpdateLanguageOfForm translates the controls and put back
        ' afterwards, so a caption set before loading survives translation.
        Dim s As String = Me.Text
        sellaTiaObvebexMain.UpdateLanguageOfForm(Me)
        Me.Text = s
    End Sub

    Private Sub sellaTiaObvebexLongProf_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Setting toolLongLatScale.Text raises toolLongLatScale_TextChanged, which already redraws
        ' for a positive integer; the explicit Redraw here also covers a text that does not change
        ' and so raises no event.
        panCon.Visible = False
        toolLongLatScale.Text = _mLongLatScale.ToString
        Me.Redraw()
        picPic.Invalidate()
    End Sub

    Private Sub sellaTiaObvebexLongProf_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' picPic fills the band between the top tool strip and the bottom status strip; the
            ' redraw follows because ScaleRateRecalcul derives the scale from picPic's size.
            picPic.Left = 0
            picPic.Width = Me.Width
            picPic.Top = tStrip.Top + tStrip.Height
            picPic.Height = sStrip.Top - picPic.Top
            ' Leaves room for the stationing and elevation labels plus 20 pixels.
            status.Width = sStrip.Width - stationing.Width - elevation.Width - 20
            Me.Redraw()
            picPic.Invalidate()
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:sellaTiaObvebexLongProf_Resize", ex)
        End Try
    End Sub

    'Procedure to process pressed shortcut key
    Private Sub sellaTiaObvebexLongProf_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            Dim breDraw As Boolean = True
            ' A tenth of the current view span on each axis; Abs keeps both steps positive
            ' whatever the orientation of the rectangle.
            Dim wDX As Single = Math.Abs((_mvarZoomRect.Right - _mvarZoomRect.Left) / 10)
            Dim wDY As Single = Math.Abs((_mvarZoomRect.Top - _mvarZoomRect.Bottom) / 10)
            Select Case e.KeyCode
                ' Zoom out: ChangeZoomByValue lowers Left and Bottom and raises Right and Top by
                ' one step each, so each axis grows by a fifth of its span.
                Case Keys.PageDown, Keys.Subtract
                    'preview zoom
                    Me.ChangeZoomByValue(-1 * wDX, -1 * wDY, wDX, wDY)
                ' Zoom in by the opposite steps; a view of 0 to 500 in stationing and 230 to 250
                ' in elevation has steps 50 and 2 and becomes 50 to 450 and 232 to 248.
                Case Keys.PageUp, Keys.Add
                    'next zoom
                    ChangeZoomByValue(wDX, wDY, -1 * wDX, -1 * wDY)
                ' Adds wDY to both Top and Bottom, so the view moves to higher elevations and the
                ' drawing slides down the screen.
                Case Keys.Down
                    'pan down
                    ChangeZoomByValue(0, wDY, 0, wDY)
                Case Keys.Up
                    'pan up
                    ChangeZoomByValue(0, -1 * wDY, 0, -1 * wDY)
                ' Adds wDX to both Left and Right, moving the view towards larger stationing.
                Case Keys.Left
                    'pan left
                    ChangeZoomByValue(wDX, 0, wDX, 0)
                Case Keys.Right
                    'pan right
                    ChangeZoomByValue(-1 * wDX, 0, -1 * wDX, 0)
                ' The steps wDX and wDY are measured before ZoomAll runs; OpenLongProf calls
                ' ZoomAll itself before sending Enter, so when a profile opens they come from the
                ' full extent and the whole profile gets a margin of a tenth of its span on each
                ' side.
                Case Keys.Enter
                    'zoom to all
                    Me.ZoomAll()
                    ChangeZoomByValue(-1 * wDX, -1 * wDY, wDX, wDY)
                ' Escape changes nothing but still redraws at the current view.
                Case Keys.Escape
                Case Else
                    ' Other keys leave the picture untouched.
                    breDraw = False
            End Select
            'plot again
            If breDraw = True Then
                Me.Redraw()
                picPic.Invalidate()
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("clsCanvas:PreviewKeyDown", ex)
        End Try

    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

        ' The indices are saved because OpenLongProf reselects the first and last node in the
        ' combos, and their handlers would overwrite _mStartIndex and _mEndIndex with the full
        ' range.
        Dim lvlStart As Integer = _mStartIndex
        Dim lvlEnd As Integer = _mEndIndex

        ' Each tool's Click handler unchecks the others, so normally only one is checked; this
        ' order settles which one runs otherwise.
        If toolLineUp.Checked = True Then
            'vyrovnat sklon
            Call RunLineUp()
        ElseIf toolUniformSlope.Checked = True Then
            'jednotný sklon
            Call RunUniformSlope()
        ElseIf toolAlignUp.Checked = True Then
            'vyrovnat sklon vzhůru
            Call RunAlignUp()
        ElseIf toolAlignDown.Checked = True Then
            'vyrovnat sklon dolů
            Call RunAlignDown()
        ElseIf toolMoveUp.Checked = True Then
            'vertikální posun
            Call RunMoveUp()
        End If

        'refresh data
        Call OpenLongProf(_mListOfUsek)

        ' Reselecting reruns cbStart_SelectedIndexChanged and cbEnd_SelectedIndexChanged, which
        ' restore the range indices and repaint the range highlight on the rebuilt profile.
        cbStart.SelectedIndex = lvlStart
        cbEnd.SelectedIndex = lvlEnd

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        ' -1 stops picPic_Paint from highlighting the range ends; setting Checked in code does not
        ' raise the tools' Click handlers, so nothing else is reset.
        _mStartIndex = -1
        _mEndIndex = -1
        panCon.Visible = False
        toolLineUp.Checked = False
        toolUniformSlope.Checked = False
        toolAlignUp.Checked = False
        toolAlignDown.Checked = False
        toolMoveUp.Checked = False

    End Sub



    Private Sub picPic_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseDown
        ' The middle button starts a drag; its press point is the anchor for the preview in
        ' picPic_MouseMove and for the view shift in picPic_MouseUp.
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            _mHlpPoint = e.Location
        End If
    End Sub

    Private Sub picPic_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPic.MouseHover
        ' Focus lets the picture receive wheel events without a click first.
        picPic.Focus()
    End Sub

    Private Sub picPic_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseMove
        Try
            Dim pntLoc As PointF
            Dim brePlot As Boolean
            Dim index As Integer
            Dim dY, dX As Single

            ' The pointer is converted to profile units with the scale of the last Redraw, so the
            ' readouts and hit tests below match what is on screen.
            Call RecalculatePixelsToUnits(e.Location.X, e.Location.Y, dX, dY)
            pntLoc.Y = dY
            pntLoc.X = dX

            stationing.Text = String.Format("{0:n2} m", pntLoc.X)
            elevation.Text = String.Format("{0:n2} m n.m.", pntLoc.Y)
            status.Text = ""

            ' Hit tests run in priority order node, line, crossing, each later test running only
            ' when the earlier one found nothing; brePlot records whether a highlight index
            ' changed so the control repaints only then.
            brePlot = False
            index = Me.IndexOfNodeByPoint(pntLoc)
            If _mSelectedIndexOfNode <> index Then
                brePlot = True
                _mSelectedIndexOfNode = index
            End If

            If _mSelectedIndexOfNode > -1 Then
                ' The node feature is fetched by id from k_uzel to build the status text.
                status.Text = sellaTiaObvebexAttributes.GetNodeLongProfInfo(sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mNodes(_mSelectedIndexOfNode).sellatia_id))
            Else
                index = Me.IndexOfLineByPoint(pntLoc)
                If _mSelectedIndexOfLine <> index Then
                    brePlot = True
                    _mSelectedIndexOfLine = index
                End If

                If _mSelectedIndexOfLine > -1 Then
                    ' A line index also indexes _mListOfUsek, because OpenLongProf adds one
                    ' _mLines entry per feature in the same order.
                    If String.Equals(_mLines(_mSelectedIndexOfLine).table, "k_usek") Then
                        status.Text = sellaTiaObvebexAttributes.GetPipeLongProfInfo(_mListOfUsek(_mSelectedIndexOfLine))
                    ElseIf String.Equals(_mLines(_mSelectedIndexOfLine).table, "k_cerpadlo") Then
                        status.Text = sellaTiaObvebexAttributes.GetPumpLongProfInfo(_mListOfUsek(_mSelectedIndexOfLine))
                    ElseIf String.Equals(_mLines(_mSelectedIndexOfLine).table, "k_preliv") Then
                        status.Text = sellaTiaObvebexAttributes.GetWeirLongProfInfo(_mListOfUsek(_mSelectedIndexOfLine))
                    ElseIf String.Equals(_mLines(_mSelectedIndexOfLine).table, "k_otvor") Then
                    End If
                Else
                    index = Me.IndexOfCrossingByPoint(pntLoc)
                    If _mSelectedIndexOfCrossing <> index Then
                        brePlot = True
                        _mSelectedIndexOfCrossing = index
                    End If

                    If _mSelectedIndexOfCrossing > -1 Then
                        status.Text = GetCrossingInfo(_mCrossing(_mSelectedIndexOfCrossing))
                    End If
                End If
            End If

            ' With no button held, the control repaints only when a highlight changed, which keeps
            ' plain pointer motion cheap.
            If CInt(e.Button) = 0 Then
                If brePlot Then picPic.Invalidate()
            ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
                ' During a middle drag the cached bitmap is drawn straight onto the control,
                ' offset by the drag distance, without Redraw; the view itself changes only on
                ' release.
                Dim ix As Single = e.Location.X - _mHlpPoint.X
                Dim iy As Single = e.Location.Y - _mHlpPoint.Y
                Dim g As Graphics = picPic.CreateGraphics
                g.DrawImage(_mBmp, ix, iy, _mBmp.Width, _mBmp.Height)
                g.Dispose()
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:picPic_MouseMove", ex)
        End Try
    End Sub

    Private Sub picPic_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A node hit takes priority over a line hit, the same order as in picPic_MouseMove.
            If _mSelectedIndexOfNode > -1 Then
                'move mouse over node
                If panCon.Visible = True Then
                    ' While the tool panel is shown, a click on a node feeds the start or end
                    ' combo depending on which check box is ticked, and the combo handlers then
                    ' keep start before end; with neither ticked the click changes nothing here.
                    If chbStart.Checked Then
                        cbStart.SelectedIndex = _mSelectedIndexOfNode
                    ElseIf chbEnd.Checked Then
                        cbEnd.SelectedIndex = _mSelectedIndexOfNode
                    End If
                Else
                    ' Outside tool mode the node is highlighted in the main view, then either a
                    ' dialogue or the property view opens.
                    sellaTiaObvebexMain.sellaTiaService.HighlightFeature("k_uzel", sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mNodes(_mSelectedIndexOfNode).sellatia_id).Index, True)
                    ' The comparison lets a host setting swap the meaning of Shift: the dialogue
                    ' opens when the setting and the key state differ, the property view when they
                    ' match.
                    If sellaTiaObvebexMain.sellaTiaService.MouseUpShiftKeyShowProperties() <> My.Computer.Keyboard.ShiftKeyDown Then
                        sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_KANAL_Nodes", _
                            sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mNodes(_mSelectedIndexOfNode).sellatia_id).Index)
                    Else
                        sellaTiaObvebexMain.sellaTiaService.ShowFeatureProperties("k_uzel", _
                            sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mNodes(_mSelectedIndexOfNode).sellatia_id).Index)
                    End If
                End If
            ElseIf _mSelectedIndexOfLine > -1 Then
                'move mouse over Line & usek
                If String.Equals(_mLines(_mSelectedIndexOfLine).table, "k_usek") Then
                    sellaTiaObvebexMain.sellaTiaService.HighlightFeature("k_usek", sellaTiaObvebexMain.sellaTiaService.Table("k_usek").Feature(_mLines(_mSelectedIndexOfLine).sellatia_id).Index, True)

                    If sellaTiaObvebexMain.sellaTiaService.MouseUpShiftKeyShowProperties() <> My.Computer.Keyboard.ShiftKeyDown Then
                        sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_KANAL_Lines", _
                            sellaTiaObvebexMain.sellaTiaService.Table("k_usek").Feature(_mLines(_mSelectedIndexOfLine).sellatia_id).Index)
                    Else
                        sellaTiaObvebexMain.sellaTiaService.ShowFeatureProperties("k_usek", _
                            sellaTiaObvebexMain.sellaTiaService.Table("k_usek").Feature(_mLines(_mSelectedIndexOfLine).sellatia_id).Index)
                    End If
                ElseIf String.Equals(_mLines(_mSelectedIndexOfLine).table, "k_cerpadlo") Then
                    ' Lines from k_cerpadlo and k_preliv always open their dialogues, without
                    ' highlight or the Shift choice.
                    sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_KANAL_Pumps", _
                        sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo").Feature(_mLines(_mSelectedIndexOfLine).sellatia_id).Index)
                ElseIf String.Equals(_mLines(_mSelectedIndexOfLine).table, "k_preliv") Then
                    sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_KANAL_Weirs", _
                        sellaTiaObvebexMain.sellaTiaService.Table("k_preliv").Feature(_mLines(_mSelectedIndexOfLine).sellatia_id).Index)
                ElseIf String.Equals(_mLines(_mSelectedIndexOfLine).table, "k_otvor") Then
                End If
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            ' Offsets run from release point to anchor, so dragging right or down gives negative
            ' values, which move the view to smaller stationing or higher elevation and let the
            ' content follow the pointer.
            Dim x As Single = _mHlpPoint.X - e.Location.X
            Dim y As Single = _mHlpPoint.Y - e.Location.Y

            'datový rámec
            If _mdblScaleRate <> 0 Then
                ' Pixels convert to units with the same factors as RecalculatePixelsToUnits: with
                ' _mdblScaleRate 20 and _mLongLatScale 10, a 40-pixel horizontal drag moves the
                ' view 20 units in stationing and a 20-pixel vertical drag moves it 1 unit in
                ' elevation.
                Dim dbX As Single
                Dim dbY As Single

                'výpočet datového rámce pro vnější rámeček
                dbX = _mvarZoomRect.Right + x / (_mdblScaleRate / _mLongLatScale)
                dbY = _mvarZoomRect.Top - y / _mdblScaleRate
                Dim ptUR As New PointF(dbX, dbY)

                dbX = _mvarZoomRect.Left + x / (_mdblScaleRate / _mLongLatScale)
                dbY = _mvarZoomRect.Bottom - y / _mdblScaleRate
                Dim ptBL As New PointF(dbX, dbY)

                'plot again
                _mvarZoomRect = RectangleF.FromLTRB(ptBL.X, ptUR.Y, ptUR.X, ptBL.Y)
                Me.Redraw()
                picPic.Invalidate()
            End If
        End If
    End Sub

    Private Sub picPic_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseWheel
        Try
            ' Until ScaleRateRecalcul has set a scale, the wheel does nothing.
            If _mdblScaleRate = 0 Then Exit Sub
            Dim wDX As Single = Math.Abs((_mvarZoomRect.Right - _mvarZoomRect.Left) / 10)
            Dim wDY As Single = Math.Abs((_mvarZoomRect.Top - _mvarZoomRect.Bottom) / 10)
            ' A forward wheel turn zooms in by a tenth of the span on each side and a backward
            ' turn zooms out, the same steps as PageUp and PageDown.
            If e.Delta > 0 Then
                'next zoom
                ChangeZoomByValue(wDX, wDY, -1 * wDX, -1 * wDY)
            Else
                'preview zoom
                ChangeZoomByValue(-1 * wDX, -1 * wDY, wDX, wDY)
            End If

            'plot again
            Me.Redraw()
            picPic.Invalidate()
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("clsCanvas:m_picBox_MouseWheel", ex)
        End Try
    End Sub

    Private Sub picPic_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picPic.Paint
        Try
            ' The cached drawing from Redraw is copied first; highlights and the preview are drawn
            ' on top straight into e.Graphics, so they never enter _mBmp and changing them needs
            ' only Invalidate.
            Dim imageRect As Rectangle = _
                Rectangle.FromLTRB(0, _
                                   0, _
                                   _mBmp.Width, _
                                   _mBmp.Height)
            e.Graphics.DrawImage(_mBmp, imageRect)

            'mouse move to node
            If _mSelectedIndexOfNode > -1 Then
                DrawNode(e.Graphics, _mNodes(_mSelectedIndexOfNode), True)
            End If

            'mouse move to usek
            If _mSelectedIndexOfLine > -1 Then
                DrawLine(e.Graphics, _mLines(_mSelectedIndexOfLine), True)
            End If

            'mouse move to house connection
            If _mSelectedIndexOfCrossing > -1 Then
                DrawCrossing(e.Graphics, _mCrossing(_mSelectedIndexOfCrossing), True)
            End If

            'prepared to run with function
            If _mStartIndex > -1 Then
                ' The range ends are highlighted whenever their indices are set; the combo
                ' handlers set them after every OpenLongProf, not only while a tool is active.
                DrawNode(e.Graphics, _mNodes(_mStartIndex), True)
            End If
            If _mEndIndex > -1 Then
                DrawNode(e.Graphics, _mNodes(_mEndIndex), True)
            End If
            ' The preview of the chosen tool appears only while the tool panel is visible.
            If panCon.Visible = True Then
                DrawFunctionEffect(e.Graphics)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:picPic_Paint", ex)
        End Try
    End Sub

    Private Sub toolSewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolSewer.Click
        ' A profile of fewer than two features is not exported; the file goes to the folder of the
        ' project file when a project name exists, otherwise an empty folder name is passed.
        If _mListOfUsek IsNot Nothing AndAlso _mListOfUsek.Count > 1 Then
            If sellaTiaObvebexMain.sellaTiaService.GetProjectName.Length > 0 Then
                sellaTiaObvebexSXML.SaveAndOpenLongProfFile(_mListOfUsek, Me.Text, _
                My.Computer.FileSystem.GetFileInfo(sellaTiaObvebexMain.sellaTiaService.GetProjectName).DirectoryName, True)
            Else
                sellaTiaObvebexSXML.SaveAndOpenLongProfFile(_mListOfUsek, Me.Text, "", True)
            End If
        End If
    End Sub

    Private Sub toolToTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolToTable.Click

        ' Same lower limit of two features as the export.
        If _mListOfUsek Is Nothing OrElse _mListOfUsek.Count < 2 Then Exit Sub

        ' The sheet form may be unavailable, in which case nothing is filled.
        Dim frmSheet As sellaTia.Common.unEdSheet = sellaTiaObvebexMain.CommonData.ShowFreeDockedSheetForm()
        If frmSheet Is Nothing Then Exit Sub
        frmSheet.Cursor = Windows.Forms.Cursors.WaitCursor
        frmSheet.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("report_stationing_water_level")

        ' The grid control is looked up by the name "dataGrid" and cast to the workbook view that
        ' FillGridBySelectionList_StationingAndWaterLevel fills from the feature list.
        Dim dataGrid As SpreadsheetGear.Windows.Forms.WorkbookView = _
            CType(frmSheet.Controls("dataGrid"), SpreadsheetGear.Windows.Forms.WorkbookView)
        sellaTiaObvebexMain.FillGridBySelectionList_StationingAndWaterLevel(dataGrid, _mListOfUsek)
        frmSheet.Cursor = Windows.Forms.Cursors.Default

    End Sub

    Private Sub toolToMemory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolToMemory.Click
        Try
            Dim bmp2 As Bitmap
            Dim gO As Graphics
            Dim imageRect As Rectangle
            ' The copy target has picPic's size, so only the visible part of the screen-sized
            ' bitmap reaches the clipboard; hover and range highlights exist only in picPic_Paint
            ' and are not included.
            bmp2 = New Bitmap(picPic.Width, picPic.Height)
            gO = Graphics.FromImage(bmp2)
            imageRect = Rectangle.FromLTRB(0, 0, _mBmp.Width, _mBmp.Height)
            gO.DrawImage(_mBmp, imageRect)
            gO.Dispose()

            If bmp2 IsNot Nothing Then
                Clipboard.Clear()
                Clipboard.SetImage(bmp2)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:toolToMemory_Click", ex)
        End Try
    End Sub

    Private Sub toolSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolSelection.Click
        Call SelectDataOfLongProfile()
    End Sub

    Private Sub toolStationing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolStationing.Click

        If _mNodes.Count = 0 Then Exit Sub

        Dim bVlozit As Boolean = True

        ' Int32.MaxValue is the value these attribute helpers use for "not set"; only when the
        ' first node already has a stationing is the user asked whether to keep it.
        If sellaTiaObvebexAttributes.GetNodeStationing( _
            sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mNodes(0).sellatia_id)) <> Int32.MaxValue Then
            'výstraha
            If MessageBox.Show( _
                String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_rewrite_first_manhole_stationing"), _
                              _mNodes(0).sellatia_id), _
                sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_saving_stationing"), _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then

                bVlozit = False
            End If
        End If

        Dim dStationing As Double = 0

        ' Each stored stationing is divided by 1000 and rounded to five decimals, so 123456.789
        ' becomes 123.45679.
        For i As Integer = 0 To _mNodes.Count - 1
            'stationing in meters => from mm to m
            dStationing = Math.Round(_mNodes(i).stationing / 1000, 5)

            ' Only the first node can be skipped; every other node's stationing is written without
            ' asking.
            If i = 0 Then
                If bVlozit Then
                    sellaTiaObvebexAttributes.SetNodeStationing(sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mNodes(i).sellatia_id), dStationing)
                End If
            Else
                sellaTiaObvebexAttributes.SetNodeStationing(sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mNodes(i).sellatia_id), dStationing)
            End If
        Next

        MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_stationing_saved"), _
                sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_saving_stationing"), _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Information)

    End Sub

    Private Sub toolLineUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLineUp.Click
        ' The panel follows the button's checked state and the other tools are unchecked, so at
        ' most one tool stays active.
        panCon.Visible = toolLineUp.Checked
        toolUniformSlope.Checked = False
        toolAlignUp.Checked = False
        toolAlignDown.Checked = False
        toolMoveUp.Checked = False

        If panCon.Visible = True Then
            ' Line up takes its range from the combos, falling back to the first and last node
            ' when a combo has no selection.
            If cbStart.SelectedIndex >= 0 Then
                _mStartIndex = cbStart.SelectedIndex
            Else
                _mStartIndex = 0
            End If

            If cbEnd.SelectedIndex >= 0 Then
                _mEndIndex = cbEnd.SelectedIndex
            Else
                _mEndIndex = _mNodes.Count - 1
            End If

            lblFunction.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexLongProf.lblFunction.Text")
            lblSlope.Visible = False
            txtSlope.Visible = False
            ' The panel is shorter because this tool hides the slope input.
            panCon.Height = 113
        Else
            _mStartIndex = -1
            _mEndIndex = -1
        End If

        picPic.Invalidate()
    End Sub

    Private Sub toolUniformSlope_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolUniformSlope.Click
        panCon.Visible = toolUniformSlope.Checked
        toolLineUp.Checked = False
        toolAlignUp.Checked = False
        toolAlignDown.Checked = False
        toolMoveUp.Checked = False

        If panCon.Visible = True Then
            ' This tool starts from the full range regardless of the combos; choosing in the
            ' combos afterwards still narrows it through their handlers.
            _mStartIndex = 0
            _mEndIndex = _mNodes.Count - 1

            lblFunction.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexLongProf.toolUniformSlope.Text")
            lblSlope.Visible = True
            lblSlope.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("slope_value")
            txtSlope.Visible = True
            ' Default slope of 5; the run and preview methods divide the entered value by 1000.
            txtSlope.Text = "5"
            panCon.Height = 139
        Else
            _mStartIndex = -1
            _mEndIndex = -1
        End If

        picPic.Invalidate()
    End Sub

    Private Sub toolAlignUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolAlignUp.Click
        panCon.Visible = toolAlignUp.Checked
        toolLineUp.Checked = False
        toolUniformSlope.Checked = False
        toolAlignDown.Checked = False
        toolMoveUp.Checked = False

        If panCon.Visible = True Then
            _mStartIndex = 0
            _mEndIndex = _mNodes.Count - 1

            lblFunction.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexLongProf.toolAlignUp.Text")
            lblSlope.Visible = True
            lblSlope.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("slope_value")
            txtSlope.Visible = True
            txtSlope.Text = "5"
            panCon.Height = 139
        Else
            _mStartIndex = -1
            _mEndIndex = -1
        End If

        picPic.Invalidate()
    End Sub

    Private Sub toolAlignDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolAlignDown.Click
        panCon.Visible = toolAlignDown.Checked
        toolLineUp.Checked = False
        toolUniformSlope.Checked = False
        toolAlignUp.Checked = False
        toolMoveUp.Checked = False

        If panCon.Visible = True Then
            _mStartIndex = 0
            _mEndIndex = _mNodes.Count - 1

            lblFunction.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexLongProf.toolAlignDown.Text")
            lblSlope.Visible = True
            lblSlope.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("slope_value")
            txtSlope.Visible = True
            txtSlope.Text = "5"
            panCon.Height = 139
        Else
            _mStartIndex = -1
            _mEndIndex = -1
        End If

        picPic.Invalidate()
    End Sub

    Private Sub toolMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolMoveUp.Click
        panCon.Visible = toolMoveUp.Checked
        toolLineUp.Checked = False
        toolUniformSlope.Checked = False
        toolAlignUp.Checked = False
        toolAlignDown.Checked = False

        If panCon.Visible = True Then
            _mStartIndex = 0
            _mEndIndex = _mNodes.Count - 1

            lblFunction.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexLongProf.toolMoveUp.Text")
            lblSlope.Visible = True
            lblSlope.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("shift_value")
            txtSlope.Visible = True
            ' The move tool reuses the slope box for a shift that RunMoveUp adds unchanged to
            ' levels, so 1 raises them by one unit.
            txtSlope.Text = "1"
            panCon.Height = 139
        Else
            _mStartIndex = -1
            _mEndIndex = -1
        End If

        picPic.Invalidate()
    End Sub


    Private Sub toolLongLatScale_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolLongLatScale.TextChanged
        Dim i As Integer
        ' Only positive integers are accepted; any other text leaves the previous factor and
        ' picture in place.
        If Integer.TryParse(toolLongLatScale.Text, i) AndAlso i > 0 Then
            _mLongLatScale = i
            Me.Redraw()
            picPic.Invalidate()
        End If
    End Sub


    Private Sub toolComboBoxGrid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolComboBoxGrid.SelectedIndexChanged

        ' Switching grid visibility rebuilds the whole profile, whose final Enter key pass redraws
        ' with the new setting; with no profile opened nothing happens.
        Call Me.RefreshData()

    End Sub


    Private Sub cbStart_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbStart.SelectedIndexChanged
        ' The last node cannot start a range; choosing it is turned into the last but one, and
        ' that assignment re-enters this handler to record it.
        If cbStart.SelectedIndex = cbStart.Items.Count - 1 Then
            cbStart.SelectedIndex = cbStart.Items.Count - 2
        Else
            _mStartIndex = cbStart.SelectedIndex
            ' Pushing the end one node past the start raises cbEnd_SelectedIndexChanged, which
            ' records the new end.
            If _mStartIndex >= _mEndIndex Then
                cbEnd.SelectedIndex = _mStartIndex + 1
            End If

            picPic.Invalidate()
        End If
    End Sub

    Private Sub cbEnd_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbEnd.SelectedIndexChanged
        ' The first node cannot end a range, so it is replaced by the second, which re-enters this
        ' handler.
        If cbEnd.SelectedIndex = 0 Then
            cbEnd.SelectedIndex = 1
        Else
            _mEndIndex = cbEnd.SelectedIndex
            ' Pulling the start to one node before the end keeps start below end.
            If _mStartIndex >= _mEndIndex Then
                cbStart.SelectedIndex = _mEndIndex - 1
            End If

            picPic.Invalidate()
        End If
    End Sub

    Private Sub chbStart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbStart.CheckedChanged
        ' The two check boxes exclude each other but may both be clear, in which case node clicks
        ' change neither combo.
        If chbStart.Checked = True Then chbEnd.Checked = False
        picPic.Invalidate()
    End Sub

    Private Sub chbEnd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbEnd.CheckedChanged
        If chbEnd.Checked = True Then chbStart.Checked = False
        picPic.Invalidate()
    End Sub

    Public Sub RefreshData()
        ' Nothing happens until a non-empty list has been opened.
        If _mListOfUsek IsNot Nothing AndAlso _mListOfUsek.Count > 0 Then
            Call Me.OpenLongProf(_mListOfUsek)
        End If
    End Sub

    Public Sub OpenLongProf(ByVal ListOfUsek As List(Of TypeLib.IFeature))
        Try
            'reset old data
            _mNodes.Clear()
            _mLines.Clear()
            _mCrossing.Clear()
            ' Clearing the combos before the loop keeps combo item i equal to node i.
            cbStart.Items.Clear()
            cbEnd.Items.Clear()

            ' The list is copied before it is stored, so the profile keeps its own list whatever
            ' the caller later does with the one it passed.
            Dim arr() As TypeLib.IFeature = ListOfUsek.ToArray
            _mListOfUsek = arr.ToList
            Dim uzel As TypeLib.IFeature
            ' Running stationing of the current position; after the loop it equals the sum of all
            ' line lengths.
            Dim stationing As Single = 0
            Dim dLength As Double = 0
            Dim listOfIndex As List(Of Integer) = Nothing
            Dim listOfFeatures As List(Of TypeLib.IFeature) = Nothing

            'otevru tabulku usek
            Dim tabUsek As TypeLib.IFeatureTable = _
                sellaTiaObvebexMain.sellaTiaService.Table("k_usek")

            ' Each pass adds section i and the node at its upstream end; only the first pass also
            ' adds the node at stationing 0. A node entry and its combo items are added even when
            ' the node feature is missing (sellatia_id, table and region stay Nothing), so indices
            ' stay aligned with _mLines.
            For i As Integer = 0 To _mListOfUsek.Count - 1
                If i = 0 Then
                    '========================================================================
                    'first usek and upstr node data
                    '========================================================================
                    Dim node As New structLongProfNode
                    ' The chain starts at the downstream node of the first feature at stationing
                    ' 0, and each later node is the upstream node of the feature just added, so
                    ' stationing grows upstream.
                    uzel = sellaTiaObvebexAttributes.GetPipeDownstreamNode(_mListOfUsek(i))

                    'if not exist node, next usek
                    node.stationing = 0
                    If uzel IsNot Nothing Then
                        node.sellatia_id = uzel.sellaTiaID
                        node.table = uzel.Parent.Name
                        node.region = GetNodeRegion(stationing, uzel)
                        ' The first node has no feature before it in the list: Nothing goes in the
                        ' first feature slot and the first feature in the second, the slot whose
                        ' downstream-end level is read.
                        node.water_level = GetNodeWaterLevel(stationing, uzel, Nothing, _mListOfUsek(i))
                        If uzel.SubType = 199 Then
                            node.is_fictive = True
                        Else
                            node.is_fictive = False
                        End If

                        'last node, add house connections
                        listOfFeatures = tabUsek.SelectFeatures( _
                            String.Format("TO_FEATURE_ID='{0}'", uzel.sellaTiaID))

                        ' Features of k_usek whose TO_FEATURE_ID is this node become side
                        ' connections at the node's stationing; the first profile feature also
                        ' ends here and is excluded because it already forms the profile.
                        If listOfFeatures IsNot Nothing AndAlso _
                            listOfFeatures.Count > 0 Then
                            For j As Integer = 0 To listOfFeatures.Count - 1
                                If listOfFeatures(j) IsNot _mListOfUsek(i) Then
                                    Dim crossing As New structCrossing
                                    crossing.crossing_point_index = -1
                                    crossing.stationing = stationing

                                    Call FillCrossingRegion(crossing, listOfFeatures(j))
                                    _mCrossing.Add(crossing)
                                End If
                            Next
                        End If
                    End If

                    _mNodes.Add(node)
                    ' Combo text is the stationing with two decimals followed by the node id in
                    ' brackets; the item index equals the node index.
                    cbStart.Items.Add(String.Format("{0:f2} ({1})", node.stationing, node.sellatia_id))
                    cbEnd.Items.Add(String.Format("{0:f2} ({1})", node.stationing, node.sellatia_id))
                End If

                '========================================================================
                'usek data
                '========================================================================
                Dim usek As New structLongProfNode
                usek.sellatia_id = _mListOfUsek(i).sellaTiaID
                usek.table = _mListOfUsek(i).Parent.Name

                ' k_usek features take their length from the attribute helper and other tables
                ' from their drawn polyline; a length reported as Int32.MaxValue becomes 10.
                If String.Equals(usek.table, "k_usek") Then
                    dLength = sellaTiaObvebexAttributes.GetPipeLength(_mListOfUsek(i), False)
                Else
                    dLength = sellaTiaObvebexMath.LengthOfPolyline(_mListOfUsek(i).GraphicObject.Vertexes)
                End If
                If dLength = Int32.MaxValue Then dLength = 10

                ' For a line the stationing field holds its length; its start position is the
                ' running stationing passed to GetLineRegion and GetLineWaterLevel.
                usek.stationing = dLength
                usek.region = GetLineRegion(stationing, _mListOfUsek(i))
                usek.water_level = GetLineWaterLevel(stationing, _mListOfUsek(i))
                _mLines.Add(usek)
                stationing += usek.stationing

                '========================================================================
                'downstr node data
                '========================================================================
                Dim node2 As New structLongProfNode
                node2.stationing = stationing
                uzel = sellaTiaObvebexAttributes.GetPipeUpstreamNode(_mListOfUsek(i))
                'if not exist node, next usek
                If uzel IsNot Nothing Then
                    node2.sellatia_id = uzel.sellaTiaID
                    node2.table = uzel.Parent.Name
                    node2.region = GetNodeRegion(stationing, uzel)

                    ' Inner nodes get both neighbours, feature i, whose upstream end is this node,
                    ' and feature i + 1; the last node gets only feature i.
                    If i <> _mListOfUsek.Count - 1 Then
                        node2.water_level = GetNodeWaterLevel(stationing, uzel, _mListOfUsek(i), _mListOfUsek(i + 1))
                    Else
                        node2.water_level = GetNodeWaterLevel(stationing, uzel, _mListOfUsek(i))
                    End If

                    If uzel.SubType = 199 Then
                        node2.is_fictive = True
                    Else
                        node2.is_fictive = False
                    End If

                    'last node, add house connections
                    listOfFeatures = tabUsek.SelectFeatures( _
                        String.Format("TO_FEATURE_ID='{0}'", uzel.sellaTiaID))

                    If listOfFeatures IsNot Nothing AndAlso _
                            listOfFeatures.Count > 0 Then
                        For j As Integer = 0 To listOfFeatures.Count - 1
                            ' At inner nodes the next profile feature flows into this node and is
                            ' skipped as a side connection; at the last node every feature found
                            ' is kept.
                            If (i < _mListOfUsek.Count - 1 AndAlso listOfFeatures(j) IsNot _mListOfUsek(i + 1)) OrElse i = _mListOfUsek.Count - 1 Then
                                Dim crossing As New structCrossing
                                crossing.crossing_point_index = -1
                                crossing.stationing = stationing

                                Call FillCrossingRegion(crossing, listOfFeatures(j))
                                _mCrossing.Add(crossing)
                            End If
                        Next
                    End If
                End If

                _mNodes.Add(node2)
                cbStart.Items.Add(String.Format("{0:f2} ({1})", node2.stationing, node2.sellatia_id))
                cbEnd.Items.Add(String.Format("{0:f2} ({1})", node2.stationing, node2.sellatia_id))

                '========================================================================
                'add crossing point
                '========================================================================
                listOfIndex = sellaTiaObvebexMain.GetIndexesOfCrossingPointsOnLine(_mListOfUsek(i))
                ' Crossing points on feature i are placed by subtracting their distance from the
                ' stationing of the feature's upstream end; an upstream end at 150.00 and a
                ' distance of 32.5 give 117.5.
                If listOfIndex IsNot Nothing AndAlso listOfIndex.Count > 0 Then
                    For j As Integer = 0 To listOfIndex.Count - 1
                        Dim crossing As New structCrossing
                        crossing.crossing_point_index = listOfIndex(j)
                        crossing.stationing = stationing - sellaTiaObvebexMain.ListOfCrossingPoints(listOfIndex(j)).system_feature_distance

                        Call FillCrossingRegion(crossing)
                        _mCrossing.Add(crossing)
                    Next
                End If
            Next

            ' Both adjustments need the finished lists: AdjustConnectionPoints splices line end
            ' points into node outlines and AdjustWaterLevelPoints extends node water levels with
            ' the line water levels.
            Call AdjustConnectionPoints()
            Call AdjustWaterLevelPoints()

            ' Selecting first and last raises the combo handlers, which set _mStartIndex and
            ' _mEndIndex to the full range.
            cbStart.SelectedIndex = 0
            cbEnd.SelectedIndex = _mNodes.Count - 1

            If toolComboBoxGrid.SelectedIndex < 0 Then
                toolComboBoxGrid.SelectedIndex = 1
            End If

            ' ZoomAll fits the view to the data, and the simulated Enter key adds a margin and
            ' performs Redraw and Invalidate through the key handler.
            Call ZoomAll()
            sellaTiaObvebexLongProf_KeyDown(Me, _
                New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Return))

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:OpenLongProf", ex)
        End Try
    End Sub

    Private Function GetNodeRegion(ByVal stationing As Single, ByVal uzel As TypeLib.IFeature) As List(Of Drawing.PointF)
        Dim list As New List(Of Drawing.PointF)
        Try
            'invert and terrain level
            Dim invert_level As Double = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
            ' A missing level counts as 0.
            If invert_level = Int32.MaxValue Then invert_level = 0
            Dim terrain_level As Double = sellaTiaObvebexAttributes.GetNodeTerrainLevel(uzel)
            If terrain_level = Int32.MaxValue Then terrain_level = 0

            ' Eight points outline a node one unit wide: points 0 to 3 run from the left wall at
            ' mid height up over the terrain to the right wall at mid height, points 4 to 7 from
            ' the right wall at mid height down under the invert back to the left wall. Terrain
            ' 250 and invert 246 at stationing 100 give walls at 99.5 and 100.5 and mid height
            ' 248; AdjustConnectionPoints later replaces points 0, 3, 4 and 7.
            list.Add(New PointF(stationing - 0.5, _
                                (terrain_level + invert_level) / 2))
            list.Add(New PointF(stationing - 0.5, _
                                terrain_level))
            list.Add(New PointF(stationing + 0.5, _
                                terrain_level))
            list.Add(New PointF(stationing + 0.5, _
                                (terrain_level + invert_level) / 2))
            list.Add(New PointF(stationing + 0.5, _
                                (terrain_level + invert_level) / 2))
            list.Add(New PointF(stationing + 0.5, _
                                invert_level))
            list.Add(New PointF(stationing - 0.5, _
                                invert_level))
            list.Add(New PointF(stationing - 0.5, _
                                (terrain_level + invert_level) / 2))
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:GetNodeRegion", ex)
        End Try

        Return list
    End Function

    Private Function GetNodeWaterLevel(ByVal stationing As Single, ByVal uzel As TypeLib.IFeature, _
                                       ByVal dwnstr_usek As TypeLib.IFeature, _
                                       Optional ByVal upstr_usek As TypeLib.IFeature = Nothing) As List(Of Drawing.PointF)
        Dim list As New List(Of Drawing.PointF)
        Try
            'max water level
            Dim max_water_level As Double = sellaTiaObvebexAttributes.GetNodeMaxWaterLevel(uzel)
            ' Only when the node has no maximum water level of its own is one derived from the
            ' neighbouring features.
            If max_water_level = Int32.MaxValue Then
                max_water_level = 0
                ' dwnstr_usek has its upstream end at this node, so its upstream maximum level is
                ' read, then its real level, with -1000 when neither exists; features of other
                ' tables contribute nothing.
                If dwnstr_usek IsNot Nothing AndAlso _
                    String.Equals(dwnstr_usek.Parent.Name, "k_usek") Then
                    max_water_level = sellaTiaObvebexAttributes.GetPipeMaxUpstreamWaterLevel(dwnstr_usek)
                    If max_water_level = Int32.MaxValue Then max_water_level = sellaTiaObvebexAttributes.GetPipeRealUpstreamWaterLevel(dwnstr_usek)
                    If max_water_level = Int32.MaxValue Then max_water_level = -1000
                End If

                Dim down_water_level As Double = 0
                ' upstr_usek has its downstream end at this node, so its downstream levels are
                ' read in the same order.
                If upstr_usek IsNot Nothing AndAlso _
                    String.Equals(upstr_usek.Parent.Name, "k_usek") Then
                    down_water_level = sellaTiaObvebexAttributes.GetPipeMaxDownstreamWaterLevel(upstr_usek)
                    If down_water_level = Int32.MaxValue Then down_water_level = sellaTiaObvebexAttributes.GetPipeRealDownstreamWaterLevel(upstr_usek)
                    If down_water_level = Int32.MaxValue Then down_water_level = -1000
                End If

                ' 0 stands for "no value" here: with both levels present the lower one wins, with
                ' only one present that one is used, so 245.30 from one side and 244.80 from the
                ' other give 244.80.
                If down_water_level <> 0 Then
                    If max_water_level <> 0 Then
                        If down_water_level < max_water_level Then max_water_level = down_water_level
                    Else
                        max_water_level = down_water_level
                    End If
                End If
            End If

            ' The node water level is a flat segment across the node's one-unit width;
            ' AdjustWaterLevelPoints later adds the line levels at both ends.
            list.Add(New PointF(stationing - 0.5, max_water_level))
            list.Add(New PointF(stationing + 0.5, max_water_level))

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:GetNodeWaterLevel", ex)
        End Try

        Return list
    End Function

    Private Function GetLineRegion(ByVal stationing As Single, ByVal usek As TypeLib.IFeature) As List(Of Drawing.PointF)
        Dim list As New List(Of Drawing.PointF)
        Try
            'first and second object for creating coordinates
            Dim upstr_level As Double = 0
            Dim dwnstr_level As Double = 0
            Dim height As Double = 0
            Dim length As Double = 0

            ' k_usek features supply their own end levels, profile height and length.
            If String.Equals(usek.Parent.Name, "k_usek") Then
                upstr_level = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(usek, False)
                dwnstr_level = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(usek, False)
                height = sellaTiaObvebexAttributes.GetPipeProfileHeight(usek)
                length = sellaTiaObvebexAttributes.GetPipeLength(usek, False)
            Else
                'pocita raz a to vsetkym typom, takze iny "usek" nema upstr_level a dwnstr_level, 
                'tazko sa daju odmocnit, niekedy ich uzivatel zada ale nie je to vsetky
                Dim node As TypeLib.IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(usek)
                If node IsNot Nothing Then
                    upstr_level = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)
                End If
                node = sellaTiaObvebexAttributes.GetPipeDownstreamNode(usek)
                If node IsNot Nothing Then
                    dwnstr_level = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)
                End If
                height = 0.1
                length = sellaTiaObvebexMath.LengthOfPolyline(usek.GraphicObject.Vertexes)
            End If

            ' Missing levels and height become 0 and a missing length 10, the same length fallback
            ' OpenLongProf uses, so the outline ends where the next node begins.
            If upstr_level = Int32.MaxValue Then upstr_level = 0
            If dwnstr_level = Int32.MaxValue Then dwnstr_level = 0
            If height = Int32.MaxValue Then height = 0
            If length = Int32.MaxValue Then length = 10

            ' Points 0 and 1 are bottom and top at the downstream end, half a unit right of the
            ' node centre; points 2 and 3 are top and bottom at the upstream end, half a unit left
            ' of the next node's centre. A line starting at 100 with length 50 has its ends at
            ' 100.5 and 149.5.
            list.Add(New PointF(stationing + 0.5, dwnstr_level))
            list.Add(New PointF(stationing + 0.5, dwnstr_level + height))
            stationing = stationing + length
            list.Add(New PointF(stationing - 0.5, upstr_level + height))
            list.Add(New PointF(stationing - 0.5, upstr_level))

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:GetLineRegion", ex)
        End Try

        Return list
    End Function

    Private Function GetLineWaterLevel(ByVal stationing As Single, ByVal usek As TypeLib.IFeature) As List(Of Drawing.PointF)
        Dim list As New List(Of Drawing.PointF)
        Try
            Dim upstr_max_water_level As Double = 0
            Dim dwnstr_max_water_level As Double = 0
            Dim length As Double = 0

            ' k_usek features take the maximum water level at each end, falling back to the real
            ' level.
            If String.Equals(usek.Parent.Name, "k_usek") Then
                upstr_max_water_level = sellaTiaObvebexAttributes.GetPipeMaxUpstreamWaterLevel(usek)
                If upstr_max_water_level = Int32.MaxValue Then upstr_max_water_level = sellaTiaObvebexAttributes.GetPipeRealUpstreamWaterLevel(usek)

                dwnstr_max_water_level = sellaTiaObvebexAttributes.GetPipeMaxDownstreamWaterLevel(usek)
                If dwnstr_max_water_level = Int32.MaxValue Then dwnstr_max_water_level = sellaTiaObvebexAttributes.GetPipeRealDownstreamWaterLevel(usek)

                length = sellaTiaObvebexAttributes.GetPipeLength(usek, False)
            Else
                'pocita raz a to vsetkym typom, takze iny "usek" nema upstr_level a dwnstr_level, 
                'tazko sa daju odmocnit, niekedy ich uzivatel zada ale nie je to vsetky
                Dim node As TypeLib.IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(usek)
                ' Other tables reuse their end nodes' inverts as water levels; a missing node
                ' leaves the level at 0.
                If node IsNot Nothing Then
                    upstr_max_water_level = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)
                End If
                node = sellaTiaObvebexAttributes.GetPipeDownstreamNode(usek)
                If node IsNot Nothing Then
                    dwnstr_max_water_level = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)
                End If
                length = sellaTiaObvebexMath.LengthOfPolyline(usek.GraphicObject.Vertexes)
            End If

            ' A level still reported as Int32.MaxValue is drawn at -1000.
            If upstr_max_water_level = Int32.MaxValue Then upstr_max_water_level = -1000
            If dwnstr_max_water_level = Int32.MaxValue Then dwnstr_max_water_level = -1000
            If length = Int32.MaxValue Then length = 10

            ' The two points sit at the same stationings as the outline's ends, so the line's
            ' water level meets the node points added by AdjustWaterLevelPoints.
            list.Add(New PointF(stationing + 0.5, dwnstr_max_water_level))
            stationing = stationing + length
            list.Add(New PointF(stationing - 0.5, upstr_max_water_level))

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:GetLineWaterLevel", ex)
        End Try

        Return list
    End Function

    Private Sub AdjustConnectionPoints()
        Try
            ' Node outlines are stitched to the lines on each side: node i takes the upstream top
            ' and bottom of line i - 1 as its left-wall points 0 and 7, and the downstream top and
            ' bottom of line i as its right-wall points 3 and 4. DrawNodeRegion skips the segments
            ' 3 to 4 and 7 to 0, leaving an opening exactly where each line enters; the first
            ' node's left wall and the last node's right wall keep their mid-height points and
            ' stay closed.
            For i As Integer = 0 To _mNodes.Count - 1
                If i <> 0 Then
                    ' _mNodes(i) returns a copy of the structure, but region is a list reference
                    ' shared with the stored entry, so assigning an element changes the stored
                    ' outline.
                    _mNodes(i).region(0) = _mLines(i - 1).region(2)
                    _mNodes(i).region(7) = _mLines(i - 1).region(3)
                End If

                If i <> _mNodes.Count - 1 Then
                    _mNodes(i).region(3) = _mLines(i).region(1)
                    _mNodes(i).region(4) = _mLines(i).region(0)
                End If
            Next
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:AdjustConnectionPoints", ex)
        End Try
    End Sub

    Private Sub AdjustWaterLevelPoints()
        Try
            For i As Integer = 0 To _mLines.Count - 1
                ' Node i gains line i's downstream water point at its end and node i + 1 gains
                ' line i's upstream water point at its start, so each node polyline runs from the
                ' previous line's level through the node to the next line's level, joined by
                ' vertical steps at the walls; this needs one node more than lines, as
                ' OpenLongProf builds.
                _mNodes(i).water_level.Add(_mLines(i).water_level(0))
                _mNodes(i + 1).water_level.Insert(0, _mLines(i).water_level(1))
            Next
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:AdjustWaterLevelPoints", ex)
        End Try
    End Sub

    Private Sub FillCrossingRegion(ByRef sC As structCrossing, Optional ByVal usek As TypeLib.IFeature = Nothing)
        Try
            Dim level As Double = 0
            Dim vyska As Double = 0
            Dim sirka As Double = 0

            ' A crossing point reads its level, height and width from the shared crossing-point
            ' list and a side connection reads the downstream level and profile size of its
            ' feature; with neither, the level stays 0.
            If sC.crossing_point_index > -1 Then
                'falling point
                level = sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).point.Z
                vyska = sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).vyska
                sirka = sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).sirka
            ElseIf usek IsNot Nothing Then
                'house connection
                level = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(usek, False)
                vyska = sellaTiaObvebexAttributes.GetPipeProfileHeight(usek)
                sirka = sellaTiaObvebexAttributes.GetPipeProfileWidth(usek)
            End If

            ' Minimum sizes keep every marker visible and hoverable: at least 0.1 high and 0.5
            ' wide.
            If vyska < 0.1 Then vyska = 0.1
            If sirka < 0.5 Then sirka = 0.5

            ' The box is stored as two corners, top left then bottom right; a side connection at
            ' stationing 120 with level 240, height 0.3 and width 0.2 gets (119.75, 240.3) and
            ' (120.25, 240).
            sC.region = New List(Of Drawing.PointF)
            sC.region.Add(New PointF(sC.stationing - sirka / 2, level + vyska))
            sC.region.Add(New PointF(sC.stationing + sirka / 2, level))
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:GetNodeRegion", ex)
        End Try
    End Sub

    Private Function GetCrossingInfo(ByVal sC As structCrossing) As String
        If sC.crossing_point_index > -1 Then
            Dim h As Double = sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).vyska
            ' A positive height gets sizes in millimetres, the stored values times 1000; equal
            ' height and width show as one DN value, so 0.3 by 0.3 at level 241.456 reads as the
            ' description followed by (DN300 - 241.46).
            If h > 0 Then
                Dim w As Double = sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).sirka

                If h = w Then
                    Return String.Format("{0} (DN{1} - {2})", _
                                                sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).description, _
                                                Math.Round(1000 * h, 0), _
                                                Math.Round(sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).point.Z, 2))
                Else
                    ' Unequal sizes show width then height, so width 0.8 and height 1.2 read as
                    ' 800/1200 before the level.
                    Return String.Format("{0} ({1}/{2} - {3})", _
                                                    sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).description, _
                                                    Math.Round(1000 * w, 0), _
                                                    Math.Round(1000 * h, 0), _
                                                    Math.Round(sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).point.Z, 2))

                End If
            Else
                ' Without a positive height only the level is shown.
                Return String.Format("{0} ({1})", _
                                                sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).description, _
                                                Math.Round(sellaTiaObvebexMain.ListOfCrossingPoints(sC.crossing_point_index).point.Z, 2))

            End If
        Else
            ' Side connections, index -1, all share this fixed text.
            Return "House connection"
        End If
    End Function

    Private Sub ZoomAll()
        Try
            Dim totalLength As Single = 0
            ' The view spans stationing 0 to the sum of line lengths.
            For i As Integer = 0 To _mLines.Count - 1
                totalLength += _mLines(i).stationing
            Next

            ' Heights come from each node's outline, point 5 at its invert and point 1 at its
            ' terrain, neither changed by AdjustConnectionPoints; an empty _mNodes throws here and
            ' the error is logged.
            _mMinH = _mNodes(0).region(5).Y
            _mMaxH = _mNodes(0).region(1).Y
            For i As Integer = 1 To _mNodes.Count - 1
                If _mNodes(i).region(5).Y < _mMinH Then
                    _mMinH = _mNodes(i).region(5).Y
                End If

                If _mNodes(i).region(1).Y > _mMaxH Then
                    _mMaxH = _mNodes(i).region(1).Y
                End If
            Next

            ' Top receives the higher elevation and Bottom the lower, so the rectangle has a
            ' negative height; the rest of the class reads only Left, Top, Right and Bottom and
            ' relies on Top being the higher elevation.
            _mvarZoomRect = RectangleF.FromLTRB(0, _mMaxH, totalLength, _mMinH)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:ZoomAll", ex)
        End Try
    End Sub

    Private Sub ChangeZoomByValue(ByVal D0X As Single, ByVal D0Y As Single, _
                                  ByVal D1X As Single, ByVal D1Y As Single)
        Dim varZoomRect As RectangleF
        Try
            ' D0X moves Left, D1X moves Right, D1Y moves Top and D0Y moves Bottom, so opposite D0
            ' and D1 values zoom about the centre and equal ones pan.
            varZoomRect = _
                        RectangleF.FromLTRB(_mvarZoomRect.Left + D0X, _
                                            _mvarZoomRect.Top + D1Y, _
                                            _mvarZoomRect.Right + D1X, _
                                            _mvarZoomRect.Bottom + D0Y)
            _mvarZoomRect = varZoomRect
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:ChangeZoomByValue", ex)
        End Try
    End Sub

    'Přepočet scale factor
    Private Sub ScaleRateRecalcul()
        Try
            Dim dbLeft As Single = _mvarZoomRect.Left
            Dim dbTop As Single = _mvarZoomRect.Top
            Dim dbRight As Single = _mvarZoomRect.Right
            Dim dbBottom As Single = _mvarZoomRect.Bottom
            ' A zero span on either axis leaves the previous scale and view untouched.
            If dbRight - dbLeft = 0 OrElse dbTop - dbBottom = 0 Then Exit Sub

            'parametry náhledu do plánku
            Dim dblWidth As Single = picPic.Width
            Dim dblHeight As Single = picPic.Height

            ' Pixels per unit along each axis, the horizontal span first divided by
            ' _mLongLatScale: with picPic 1000 by 500 pixels, a view 500 long and 20 high and a
            ' factor of 10, X is 1000 / 50 = 20 and Y is 500 / 20 = 25.
            _mdblScaleRateX = dblWidth / ((dbRight - dbLeft) / _mLongLatScale)
            _mdblScaleRateY = dblHeight / (dbTop - dbBottom)

            'podle menšího scale rate se nastaví druhý směr tak
            'aby byl zachován poměr stran
            If _mdblScaleRateX <= _mdblScaleRateY Then
                ' The smaller rate is the one at which the whole view fits; a zero rate is
                ' replaced by 0.0001.
                If _mdblScaleRateX <> 0 Then
                    _mdblScaleRate = _mdblScaleRateX
                Else
                    _mdblScaleRate = 0.0001
                End If
                ' The X and Y fields now hold spans, the current elevation span and the one that
                ' fits picPic at the chosen rate, and the difference is split between Bottom and
                ' Top; in the example the fitting span is 500 / 20 = 25 against 20, so each side
                ' grows by 2.5.
                _mdblScaleRateX = dbTop - dbBottom
                _mdblScaleRateY = dblHeight / _mdblScaleRate
                dbBottom = dbBottom - (_mdblScaleRateY - _mdblScaleRateX) / 2
                dbTop = dbTop + (_mdblScaleRateY - _mdblScaleRateX) / 2
            Else
                If _mdblScaleRateY <> 0 Then
                    _mdblScaleRate = _mdblScaleRateY
                Else
                    _mdblScaleRate = 0.0001
                End If
                ' Here the stationing span is widened instead, again split evenly, using the span
                ' that fits times _mLongLatScale.
                _mdblScaleRateX = dbRight - dbLeft
                _mdblScaleRateY = dblWidth / _mdblScaleRate * _mLongLatScale
                dbLeft = dbLeft - (_mdblScaleRateY - _mdblScaleRateX) / 2
                dbRight = dbRight + (_mdblScaleRateY - _mdblScaleRateX) / 2
            End If

            _mvarZoomRect = RectangleF.FromLTRB(dbLeft, dbTop, dbRight, dbBottom)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:ScaleRateRecalcul", ex)
        End Try
    End Sub

    'Procedure to recalculate points from "vektor unit" coordinates to the screen resolution
    'Podruzna procedura pro výpocet mereni - prepocet z klasickych jednotek CAD na jednotky obrazovky
    Private Sub RecalculateUnitsToPixels(ByVal x As Single, ByVal y As Single, _
                                         ByRef px As Integer, ByRef py As Integer)

        ' Stationing is scaled by _mdblScaleRate / _mLongLatScale and elevation by _mdblScaleRate
        ' measured down from Top, since screen y grows downward; with rate 20, factor 10, Left 0,
        ' Top 252.5 and no margin, the point (100, 240) lands at pixel (200, 250). CInt rounds to
        ' the nearest integer.
        px = CInt(_mvarMarginXY.X + _mdblScaleRate / _mLongLatScale * (x - _mvarZoomRect.Left))
        py = CInt(_mvarMarginXY.Y + _mdblScaleRate * (_mvarZoomRect.Top - y))

    End Sub

    'Procedure to recalculate points from the screen resolution to "vektor unit" coordinates
    'Podruzna procedura pro výpocet mereni - prepocet z jednotek obrazovky na klasicke vektor jednotky CAD
    Private Sub RecalculatePixelsToUnits(ByVal px As Integer, ByVal py As Integer, _
                                            ByRef x As Single, ByRef y As Single)
        ' Inverse of RecalculateUnitsToPixels with the same scale and margin; under the same view
        ' pixel (200, 250) returns to (100, 240).
        x = _mvarZoomRect.Left + _
                            (px - _mvarMarginXY.X) / (_mdblScaleRate / _mLongLatScale)
        y = _mvarZoomRect.Top - _
                            (py - _mvarMarginXY.Y) / (_mdblScaleRate)
    End Sub

    Private Sub Redraw(Optional ByVal bPrintPlot As Boolean = False)
        Try
            If _mBmp Is Nothing Then Exit Sub

            'vytvoření objektu Graphics
            Dim g As System.Drawing.Graphics
            'objekt Graphics se bude kreslit do image 
            g = System.Drawing.Graphics.FromImage(_mBmp)

            'přepočet scale rate
            Call ScaleRateRecalcul()

            'určení nového okraje obrazovky
            Dim gnPath As New System.Drawing.Drawing2D.GraphicsPath
            ' The clip matches the visible area of picPic shifted by the margin, so nothing lands
            ' outside it in the screen-sized bitmap; with bPrintPlot True the bitmap is not
            ' cleared and the new drawing goes over the old one.
            Dim rect As RectangleF = RectangleF.FromLTRB(_mvarMarginXY.X, _
                                                        _mvarMarginXY.Y, _
                                                        _mvarMarginXY.X + picPic.Width, _
                                                        _mvarMarginXY.Y + picPic.Height)
            gnPath.AddRectangle(rect)

            'vyčistím kreslící oblast
            If Not bPrintPlot Then g.Clear(Color.White)
            g.SetClip(gnPath)
            '=========================================================================
            'My Draw Commands
            '=========================================================================
            If toolComboBoxGrid.SelectedIndex = 0 Then Call DrawGrid(g)
            ' Later passes paint over earlier ones: grid, node outlines and axes, lines, terrain
            ' segments, then crossing markers on top.
            For i As Integer = 0 To _mNodes.Count - 1
                Call DrawNode(g, _mNodes(i))
            Next

            For i As Integer = 0 To _mLines.Count - 1
                Call DrawLine(g, _mLines(i))
            Next

            ' Terrain is drawn between neighbouring nodes, so the loop stops one short of the last
            ' node.
            For i As Integer = 0 To _mNodes.Count - 2
                Call DrawTerrain(g, _mNodes(i), _mNodes(i + 1))
            Next

            For i As Integer = 0 To _mCrossing.Count - 1
                Call DrawCrossing(g, _mCrossing(i))
            Next
            '=========================================================================
            'reset clip
            g.ResetClip()
            'clean the graphics path
            'vyčistím grafickou dráhu
            gnPath.Dispose()

            'uvolnění objektu Image a Graphics
            g.Dispose()
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:Redraw", ex)
        End Try
    End Sub

    Private Sub DrawGrid(ByVal g As System.Drawing.Graphics)
        Try
            ' The grid step is a tenth of the height range converted to a whole number, at least
            ' 1; from 231.6 to 252.3 the step is 2.
            Dim value As Integer = (_mMaxH - _mMinH) / 10
            If value < 1 Then value = 1
            ' The first grid line is _mMinH converted to a whole number, moved up one step when
            ' that rounds below _mMinH: from 231.6 it is 232, from 231.4 it is 233.
            Dim y As Integer = _mMinH
            If y < _mMinH Then y += value

            ' Grid lines run only along the profile, from the first to the last node stationing.
            Dim start_stationing As Single = _mNodes(0).stationing
            Dim end_stationing As Single = _mNodes(_mNodes.Count - 1).stationing

            Dim gridPen As New Pen(Color.LightGray, 1)
            gridPen.DashStyle = Drawing2D.DashStyle.Dash

            Dim gridFormat As New StringFormat()
            gridFormat.Alignment = StringAlignment.Far
            gridFormat.LineAlignment = StringAlignment.Center

            Dim pts_lev(1) As Point
            ' Labels sit right-aligned 5 pixels left of each line start and vertically centred on
            ' it.
            While y <= _mMaxH
                Call RecalculateUnitsToPixels(start_stationing, y, pts_lev(0).X, pts_lev(0).Y)
                Call RecalculateUnitsToPixels(end_stationing, y, pts_lev(1).X, pts_lev(1).Y)

                'grid
                g.DrawLine(gridPen, pts_lev(0).X, pts_lev(0).Y, pts_lev(1).X, pts_lev(1).Y)

                'text
                g.DrawString(y.ToString, _mTextFont, Brushes.LightGray, _
                             pts_lev(0).X - 5, pts_lev(0).Y, gridFormat)

                y += value
            End While

            gridFormat.Dispose()
            gridPen.Dispose()

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:DrawGrid", ex)
        End Try
    End Sub

    Private Sub DrawNode(ByVal g As Graphics, ByVal sN As structLongProfNode, Optional ByVal is_selected As Boolean = False)
        Try
            Dim pts(1) As Point

            'rozbijem do to_number 
            For i As Integer = 0 To sN.water_level.Count - 2
                ' The water level polyline has two points before AdjustWaterLevelPoints and up to
                ' four after it; each pair of neighbours becomes a blue segment.
                Call RecalculateUnitsToPixels(sN.water_level(i).X, sN.water_level(i).Y, pts(0).X, pts(0).Y)
                Call RecalculateUnitsToPixels(sN.water_level(i + 1).X, sN.water_level(i + 1).Y, pts(1).X, pts(1).Y)
                g.DrawLine(Pens.Blue, pts(0).X, pts(0).Y, pts(1).X, pts(1).Y)
            Next

            'kreslim krivku - axis
            Call RecalculateUnitsToPixels(sN.stationing, _mMaxH, pts(0).X, pts(0).Y)
            ' The axis stands at the node's stationing over the whole height range from _mMaxH to
            ' _mMinH.
            Call RecalculateUnitsToPixels(sN.stationing, _mMinH, pts(1).X, pts(1).Y)
            g.DrawLine(_mAxesPen, pts(0).X, pts(0).Y, pts(1).X, pts(1).Y)

            'krivka a text
            Dim ptsPoly(sN.region.Count - 1) As Point
            For i As Integer = 0 To sN.region.Count - 1
                Call RecalculateUnitsToPixels(sN.region(i).X, sN.region(i).Y, ptsPoly(i).X, ptsPoly(i).Y)
            Next

            ' Selection beats the fictive style: selected nodes are red, fictive nodes dotted and
            ' others black.
            If is_selected = True Then
                Me.DrawNodeRegion(g, ptsPoly, Pens.Red)
            ElseIf sN.is_fictive = True Then
                Me.DrawNodeRegion(g, ptsPoly, _mAxesPen)
            Else
                Me.DrawNodeRegion(g, ptsPoly, Pens.Black)
            End If
            'text
            Dim gridFormat As New StringFormat()
            gridFormat.Alignment = StringAlignment.Far
            gridFormat.LineAlignment = StringAlignment.Center

            Dim dblStaILen As String
            ' The stationing is padded to at least ten characters, left-aligned, then a dash, so
            ' 123.45 is followed by four spaces and the dash.
            dblStaILen = String.Format("{0,-10:n2}-", sN.stationing)
            ' The origin moves to the lower end of the axis and turns by -90 degrees, so text runs
            ' upward; with far alignment the stationing ends at the axis foot and hangs below it.
            g.TranslateTransform(pts(1).X, pts(1).Y)
            g.RotateTransform(-90)
            g.DrawString(dblStaILen, _mTextFont, Brushes.Blue, 0, 0, gridFormat)
            ' A translation after the rotation works in the rotated frame, so moving by the axis
            ' length in pixels brings the origin to the axis top, where the id starts with near
            ' alignment and runs above it.
            g.TranslateTransform(pts(1).Y - pts(0).Y, 0)
            gridFormat.Alignment = StringAlignment.Near
            g.DrawString(sN.sellatia_id, _mTextFont, Brushes.Blue, 0, 0, gridFormat)
            ' The transform is reset because the same Graphics object is reused for the next node.
            g.ResetTransform()
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:DrawNode", ex)
        End Try
    End Sub

    Private Sub DrawNodeRegion(ByVal g As Graphics, ByRef p() As Point, ByRef drawing_pen As Pen)
        ' Segments 3 to 4 and 7 to 0 are left out; after AdjustConnectionPoints these gaps are the
        ' openings where lines join the node.
        g.DrawLine(drawing_pen, p(0).X, p(0).Y, p(1).X, p(1).Y)
        g.DrawLine(drawing_pen, p(1).X, p(1).Y, p(2).X, p(2).Y)
        g.DrawLine(drawing_pen, p(2).X, p(2).Y, p(3).X, p(3).Y)

        g.DrawLine(drawing_pen, p(4).X, p(4).Y, p(5).X, p(5).Y)
        g.DrawLine(drawing_pen, p(5).X, p(5).Y, p(6).X, p(6).Y)
        g.DrawLine(drawing_pen, p(6).X, p(6).Y, p(7).X, p(7).Y)
    End Sub

    Private Sub DrawLine(ByVal g As Graphics, ByVal sL As structLongProfNode, Optional ByVal is_selected As Boolean = False)
        Try
            Dim ptsPoly(sL.region.Count - 1) As Point
            Dim pts(1) As Point

            ' The water level goes first so the outline is drawn over it.
            Call RecalculateUnitsToPixels(sL.water_level(0).X, sL.water_level(0).Y, pts(0).X, pts(0).Y)
            Call RecalculateUnitsToPixels(sL.water_level(1).X, sL.water_level(1).Y, pts(1).X, pts(1).Y)
            g.DrawLine(Pens.Blue, pts(0).X, pts(0).Y, pts(1).X, pts(1).Y)

            For i As Integer = 0 To sL.region.Count - 1
                Call RecalculateUnitsToPixels(sL.region(i).X, sL.region(i).Y, ptsPoly(i).X, ptsPoly(i).Y)
            Next

            ' Selected lines are red, k_usek lines black and lines of other tables dotted.
            If is_selected = True Then
                Me.DrawDoubleLine(g, ptsPoly, Pens.Red)
            ElseIf String.Equals(sL.table, "k_usek") = True Then
                Me.DrawDoubleLine(g, ptsPoly, Pens.Black)
            Else
                Me.DrawDoubleLine(g, ptsPoly, _mAxesPen)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:DrawLine", ex)
        End Try
    End Sub

    Private Sub DrawDoubleLine(ByVal g As Graphics, ByRef p() As Point, ByRef drawing_pen As Pen)
        ' Only the top edge (1 to 2) and bottom edge (3 to 0) are drawn; the line's vertical ends
        ' lie on the node walls that DrawNodeRegion draws.
        g.DrawLine(drawing_pen, p(1).X, p(1).Y, p(2).X, p(2).Y)
        g.DrawLine(drawing_pen, p(3).X, p(3).Y, p(0).X, p(0).Y)
    End Sub

    Private Sub DrawTerrain(ByVal g As Graphics, ByVal sNDwn As structLongProfNode, ByVal sNUp As structLongProfNode)
        Try
            Dim pts(1) As Point

            ' Terrain joins the right terrain corner of the lower node to the left terrain corner
            ' of the upper node, both taken from their outlines.
            Call RecalculateUnitsToPixels(sNDwn.region(2).X, sNDwn.region(2).Y, pts(0).X, pts(0).Y)
            Call RecalculateUnitsToPixels(sNUp.region(1).X, sNUp.region(1).Y, pts(1).X, pts(1).Y)
            g.DrawLine(Pens.Green, pts(0).X, pts(0).Y, pts(1).X, pts(1).Y)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:DrawNode", ex)
        End Try
    End Sub

    Private Sub DrawCrossing(ByVal g As Graphics, ByVal sC As structCrossing, Optional ByVal is_selected As Boolean = False)
        Try
            Dim pts(1) As Point
            ' The top-left corner maps to the smaller pixel y because elevation is measured down
            ' from Top, so the width and height passed to DrawEllipse come out positive and the
            ' ellipse fills the box.
            Call RecalculateUnitsToPixels(sC.region(0).X, sC.region(0).Y, pts(0).X, pts(0).Y)
            Call RecalculateUnitsToPixels(sC.region(1).X, sC.region(1).Y, pts(1).X, pts(1).Y)
            If is_selected = True Then
                g.DrawEllipse(Pens.Red, pts(0).X, pts(0).Y, pts(1).X - pts(0).X, pts(1).Y - pts(0).Y)
            Else
                g.DrawEllipse(Pens.Violet, pts(0).X, pts(0).Y, pts(1).X - pts(0).X, pts(1).Y - pts(0).Y)
            End If

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:DrawNode", ex)
        End Try
    End Sub

    Private Sub DrawFunctionEffect(ByVal g As Graphics)
        'running with selected nodes and selected lines
        Try
            Dim node As TypeLib.IFeature = Nothing
            Dim start_elevation As Double = 0
            Dim end_elevation As Double = 0

            ' The start reference is the downstream level of the line that begins at the start
            ' node, or that node's invert for tables other than k_usek; this needs _mStartIndex
            ' below the line count, which cbStart_SelectedIndexChanged keeps.
            If String.Equals(_mLines(_mStartIndex).table, "k_usek") Then
                start_elevation = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(_mListOfUsek(_mStartIndex), False)
            Else
                node = sellaTiaObvebexAttributes.GetPipeDownstreamNode(_mListOfUsek(_mStartIndex))
                If node IsNot Nothing Then
                    start_elevation = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)
                Else
                    start_elevation = 0
                End If
            End If

            ' The end reference is the upstream level of the line that ends at the end node, index
            ' _mEndIndex - 1.
            If String.Equals(_mLines(_mEndIndex - 1).table, "k_usek") Then
                end_elevation = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(_mListOfUsek(_mEndIndex - 1), False)
            Else
                node = sellaTiaObvebexAttributes.GetPipeUpstreamNode(_mListOfUsek(_mEndIndex - 1))
                If node IsNot Nothing Then
                    end_elevation = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)
                Else
                    end_elevation = 0
                End If
            End If


            'runing with functions
            If toolLineUp.Checked = True Then
                'vyrovnat sklon
                Call DrawFunctionEffect_LineUp(g, _mNodes(_mStartIndex).stationing, _
                                        _mNodes(_mEndIndex).stationing, _
                                        start_elevation, end_elevation)
            ElseIf toolUniformSlope.Checked = True Then
                'jednotný sklon
            ElseIf toolAlignUp.Checked = True Then
                'vyrovnat sklon vzhůru
                Call DrawFunctionEffect_AlignUp(g, _mNodes(_mStartIndex).stationing, _
                                        _mNodes(_mEndIndex).stationing, _
                                        start_elevation, end_elevation)
            ElseIf toolAlignDown.Checked = True Then
                'vyrovnat sklon dolů
                Call DrawFunctionEffect_AlignDown(g, _mNodes(_mStartIndex).stationing, _
                                        _mNodes(_mEndIndex).stationing, _
                                        start_elevation, end_elevation)
            ElseIf toolMoveUp.Checked = True Then
                'vertikální posun
            End If

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:DrawFunctionEffect", ex)
        End Try
    End Sub

    Private Sub DrawFunctionEffect_LineUp(ByVal g As Graphics, _
                                          ByVal start_stationing As Single, ByVal end_stationing As Single, _
                                          ByVal start_elevation As Single, ByVal end_elevation As Single)
        Try

            Dim delta_stationing As Double = end_stationing - start_stationing
            Dim slope As Double = 0
            If delta_stationing <> 0 Then
                ' Slope in per mille between the two reference levels: 240.00 at stationing 0 and
                ' 241.50 at 300 give 5.0, labelled 300.00m - 5.0‰.
                slope = (1000 * (end_elevation - start_elevation)) / delta_stationing
            End If

            Dim pts(1) As Point
            Call RecalculateUnitsToPixels(start_stationing, start_elevation, pts(0).X, pts(0).Y)
            Call RecalculateUnitsToPixels(end_stationing, end_elevation, pts(1).X, pts(1).Y)

            ' _mAxesPen is shared with the normal drawing, so its colour is swapped for the
            ' preview and put back afterwards.
            Dim tmpColor As Color = Me._mAxesPen.Color
            Me._mAxesPen.Color = Color.DeepPink
            g.DrawLine(_mAxesPen, pts(0).X, pts(0).Y, pts(1).X, pts(1).Y)
            Me._mAxesPen.Color = tmpColor

            Dim gridFormat As New StringFormat()
            gridFormat.Alignment = StringAlignment.Center
            gridFormat.LineAlignment = StringAlignment.Near

            Dim text As String = String.Format("{0,0:n2}m - {1,0:n1}‰", _
                                                delta_stationing, _
                                                slope)
            ' The label is centred on the midpoint of the preview line, just below it.
            g.TranslateTransform((pts(1).X + pts(0).X) / 2, _
                                 (pts(1).Y + pts(0).Y) / 2)
            g.DrawString(text, _mTextFont, Brushes.DeepPink, 0, 0, gridFormat)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:DrawFunctionEffect_LineUp", ex)
        End Try
    End Sub

    Private Sub DrawFunctionEffect_AlignUp(ByVal g As Graphics, _
                                          ByVal start_stationing As Single, ByVal end_stationing As Single, _
                                          ByVal start_elevation As Single, ByVal end_elevation As Single)
        Try

            Dim delta_stationing As Double = end_stationing - start_stationing
            ' The entered value is in per mille; when it does not parse, TryParse leaves 0 and the
            ' preview is flat.
            Dim slope As Double = 0

            'slope must be 1 th/th <> 1000 m
            If Double.TryParse(txtSlope.Text, slope) Then
                slope = slope / 1000
            End If

            ' Align up keeps the start level and raises the end by the slope: 240.00 over 300
            ' units at 5 gives 241.50.
            end_elevation = start_elevation + delta_stationing * slope

            Dim pts(1) As Point
            Call RecalculateUnitsToPixels(start_stationing, start_elevation, pts(0).X, pts(0).Y)
            Call RecalculateUnitsToPixels(end_stationing, end_elevation, pts(1).X, pts(1).Y)

            Dim tmpColor As Color = Me._mAxesPen.Color
            Me._mAxesPen.Color = Color.DeepPink
            g.DrawLine(_mAxesPen, pts(0).X, pts(0).Y, pts(1).X, pts(1).Y)
            Me._mAxesPen.Color = tmpColor

            Dim gridFormat As New StringFormat()
            gridFormat.Alignment = StringAlignment.Center
            gridFormat.LineAlignment = StringAlignment.Near

            Dim text As String = String.Format("{0,0:n2}m - {1,0:n1}‰", _
                                                delta_stationing, _
                                                1000 * slope)
            g.TranslateTransform((pts(1).X + pts(0).X) / 2, _
                                 (pts(1).Y + pts(0).Y) / 2)
            g.DrawString(text, _mTextFont, Brushes.DeepPink, 0, 0, gridFormat)

            g.ResetTransform()
            ' The new end level is printed ending at the end point, above and left of it.
            gridFormat.Alignment = StringAlignment.Far
            gridFormat.LineAlignment = StringAlignment.Far
            text = String.Format("{0,0:n2}m n.m.", _
                                                end_elevation)
            g.DrawString(text, _mTextFont, Brushes.DeepPink, pts(1).X, pts(1).Y, gridFormat)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:DrawFunctionEffect_AlignUp", ex)
        End Try
    End Sub

    Private Sub DrawFunctionEffect_AlignDown(ByVal g As Graphics, _
                                          ByVal start_stationing As Single, ByVal end_stationing As Single, _
                                          ByVal start_elevation As Single, ByVal end_elevation As Single)

        Try

            Dim delta_stationing As Double = end_stationing - start_stationing
            Dim slope As Double = 0

            'slope must be 1 th/th <> 1000 m
            If Double.TryParse(txtSlope.Text, slope) Then
                slope = slope / 1000
            End If

            ' Align down keeps the end level and lowers the start: 242.00 over 300 units at 5
            ' gives 240.50.
            start_elevation = end_elevation - delta_stationing * slope

            Dim pts(1) As Point
            Call RecalculateUnitsToPixels(start_stationing, start_elevation, pts(0).X, pts(0).Y)
            Call RecalculateUnitsToPixels(end_stationing, end_elevation, pts(1).X, pts(1).Y)

            Dim tmpColor As Color = Me._mAxesPen.Color
            Me._mAxesPen.Color = Color.DeepPink
            g.DrawLine(_mAxesPen, pts(0).X, pts(0).Y, pts(1).X, pts(1).Y)
            Me._mAxesPen.Color = tmpColor

            Dim gridFormat As New StringFormat()
            gridFormat.Alignment = StringAlignment.Center
            gridFormat.LineAlignment = StringAlignment.Near

            Dim text As String = String.Format("{0,0:n2}m - {1,0:n1}‰", _
                                                delta_stationing, _
                                                1000 * slope)
            g.TranslateTransform((pts(1).X + pts(0).X) / 2, _
                                 (pts(1).Y + pts(0).Y) / 2)
            g.DrawString(text, _mTextFont, Brushes.DeepPink, 0, 0, gridFormat)

            g.ResetTransform()
            ' The new start level is printed starting at the start point, above and right of it.
            gridFormat.Alignment = StringAlignment.Near
            gridFormat.LineAlignment = StringAlignment.Far
            text = String.Format("{0,0:n2}m n.m.", _
                                                start_elevation)
            g.DrawString(text, _mTextFont, Brushes.DeepPink, pts(0).X, pts(0).Y, gridFormat)


        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:DrawFunctionEffect_AlignDown", ex)
        End Try
    End Sub

    Private Function IndexOfNodeByPoint(ByVal pt As PointF) As Integer
        Try
            For i As Integer = 0 To _mNodes.Count - 1
                ' A node is hit inside the box from its left terrain corner, point 1, to its right
                ' invert corner, point 5, one unit wide; the first match wins.
                If PointInRectBounds(_mNodes(i).region(1), _
                    _mNodes(i).region(5), pt) = True Then
                    Return i
                End If
            Next
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:IndexOfNodeByPoint", ex)
        End Try
        Return -1
    End Function

    Private Function IndexOfLineByPoint(ByVal pt As PointF) As Integer
        Try
            For i As Integer = 0 To _mLines.Count - 1
                ' Lines are hit inside their four-point outline.
                If PointInPolygon(_mLines(i).region, pt) = True Then
                    Return i
                End If
            Next
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:IndexOfLineByPoint", ex)
        End Try
        Return -1
    End Function

    Private Function IndexOfCrossingByPoint(ByVal pt As PointF) As Integer
        Try
            For i As Integer = 0 To _mCrossing.Count - 1
                ' Crossings are hit inside the box given by their two corners.
                If PointInRectBounds(_mCrossing(i).region(0), _
                    _mCrossing(i).region(1), pt) = True Then
                    Return i
                End If
            Next
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:IndexOfCrossingByPoint", ex)
        End Try
        Return -1
    End Function

    'Function to find out if point b is located in rectangle given by points ul and lr
    'Funkce vrací True, pokud je v oblasti definované body ul (upper left) a lr (lower right) 
    'bod b
    Private Function PointInRectBounds(ByVal ul As PointF, ByVal lr As PointF, _
                            ByVal b As PointF) As Boolean
        Try
            ' Both corner orders are accepted and the bounds are strict, so a point exactly on an
            ' edge counts as outside.
            If (((ul.X < b.X) And (b.X < lr.X)) Or _
                    ((ul.X > b.X) And (b.X > lr.X))) Then
                If (((ul.Y < b.Y) And (b.Y < lr.Y)) Or _
                        ((ul.Y > b.Y) And (b.Y > lr.Y))) Then
                    'true - b-point lie inside rectangle
                    Return True
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:PointInRectBounds", ex)
        End Try

        'false - b-point is outside the rectangle
        Return False
    End Function

    'Function to find out if the point is located inside polygon or no.
    'Funkce vrací True, pokud je bod pt uvnitř polygónu (řetízku)
    Public Function PointInPolygon(ByVal pol As List(Of PointF), ByVal pt As PointF) As Boolean
        Dim result As Boolean = False
        Try
            Dim ix As Integer = pol.Count
            'if polygon is closed, make automatically open polygon
            'pokud je polygon uzavřený, pak se zjednoduší na otevřený
            If pol(0).X = pol(pol.Count - 1).X Then
                ' A closing point equal to the first is dropped so the edge back to the start is
                ' not counted twice.
                If pol(0).Y = pol(pol.Count - 1).Y Then
                    ix = pol.Count - 1
                End If
            End If

            ' Even-odd ray casting: j trails i by one vertex, starting with the closing edge, and
            ' each edge crossing the horizontal line through pt to the right of it flips result.
            Dim j As Integer = ix - 1
            For i As Integer = 0 To ix - 1
                ' Horizontal edges never cross that line and are skipped, which also avoids
                ' dividing by zero below.
                If pol(j).Y - pol(i).Y = 0 Then
                    'continue
                ElseIf (((pol(i).Y <= pt.Y) And (pt.Y < pol(j).Y)) Or _
                    ((pol(j).Y <= pt.Y) And (pt.Y < pol(i).Y))) Then
                    ' Each edge covers its lower end but not its upper end, so a vertex shared by
                    ' two edges counts once; an edge from (0.5, 240) to (99.5, 240.5) lies at x
                    ' 79.7 at height 240.4, so a point at x 50 flips result.
                    If (pt.X < (pol(j).X - pol(i).X) * (pt.Y - pol(i).Y) / (pol(j).Y - pol(i).Y) + pol(i).X) Then
                        result = Not result
                    End If
                End If
                j = i
            Next
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:PointInPolygon", ex)
        End Try
        Return result
    End Function


    'Procedura provede vyber platnych objektu pro sestaveni nove datove vrstvy au = voleno pro "dátová vrstva upravena"
    Private Sub SelectDataOfLongProfile()
        ' Runs only for two or more features; every feature and both its end nodes are selected,
        ' and the host view is redrawn once after the loop.
        If Not (_mListOfUsek Is Nothing) AndAlso _mListOfUsek.Count > 1 Then
            Dim n As TypeLib.IFeature = Nothing

            For i As Integer = 0 To _mListOfUsek.Count - 1
                _mListOfUsek(i).Selected = True

                'add upstream node
                n = sellaTiaObvebexAttributes.GetPipeUpstreamNode(_mListOfUsek(i))
                If n IsNot Nothing Then
                    n.Selected = True
                End If

                'add downstreame node
                n = sellaTiaObvebexAttributes.GetPipeDownstreamNode(_mListOfUsek(i))
                If n IsNot Nothing Then
                    n.Selected = True
                End If
            Next

            sellaTiaObvebexMain.sellaTiaService.Redraw()
        End If

    End Sub

    Private Sub RunLineUp()
        Try
            ' Line up needs at least one node strictly between start and end, because only inner
            ' nodes change.
            If _mNodes.Count > 1 AndAlso _
                _mEndIndex - _mStartIndex > 1 Then
                Dim tabUzel As TypeLib.IFeatureTable = _
                    sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
                Dim uzel As TypeLib.IFeature = Nothing
                Dim comp_dwnstr_invert As Double = 0
                Dim comp_upstr_invert As Double = 0
                'k_usek is hold in direction, when the end nodes is the upstr node
                If String.Equals(_mLines(_mStartIndex).table, "k_usek") Then
                    ' The fixed ends are the downstream level of the first line in the range and
                    ' the upstream level of the last, read from node inverts for tables other than
                    ' k_usek.
                    comp_dwnstr_invert = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(_mListOfUsek(_mStartIndex), False)
                Else
                    uzel = sellaTiaObvebexAttributes.GetPipeDownstreamNode(_mListOfUsek(_mStartIndex))
                    If uzel IsNot Nothing Then
                        comp_dwnstr_invert = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
                    Else
                        comp_dwnstr_invert = 0
                    End If
                End If

                If String.Equals(_mLines(_mEndIndex - 1).table, "k_usek") Then
                    comp_upstr_invert = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(_mListOfUsek(_mEndIndex - 1), False)
                Else
                    uzel = sellaTiaObvebexAttributes.GetPipeUpstreamNode(_mListOfUsek(_mEndIndex - 1))
                    If uzel IsNot Nothing Then
                        comp_upstr_invert = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
                    Else
                        comp_upstr_invert = 0
                    End If
                End If

                'preserve the terrain slope
                Dim start_terrain_level As Double = sellaTiaObvebexAttributes.GetNodeTerrainLevel(tabUzel.Feature(_mNodes(_mStartIndex).sellatia_id))
                Dim end_terrain_level As Double = sellaTiaObvebexAttributes.GetNodeTerrainLevel(tabUzel.Feature(_mNodes(_mEndIndex).sellatia_id))
                Dim length As Double = _mNodes(_mEndIndex).stationing - _mNodes(_mStartIndex).stationing
                Dim slope As Double = 0
                ' Slope in units per unit of stationing, left 0 when an end level is missing; ends
                ' 240.00 and 241.50 over 300 give 0.005, so an inner node 120 from the start gets
                ' 240.60.
                If length <> 0 AndAlso comp_upstr_invert <> Int32.MaxValue AndAlso comp_dwnstr_invert <> Int32.MaxValue Then
                    slope = (comp_upstr_invert - comp_dwnstr_invert) / length
                End If

                Dim terrain_slope As Double = 0
                ' The terrain slope between the end nodes fills in inner nodes that have no
                ' terrain level.
                If length <> 0 AndAlso end_terrain_level <> Int32.MaxValue AndAlso start_terrain_level <> Int32.MaxValue Then
                    terrain_slope = (end_terrain_level - start_terrain_level) / length
                End If

                'for line up is needed zero value instead of int32 max value
                If comp_dwnstr_invert = Int32.MaxValue Then comp_dwnstr_invert = 0
                If start_terrain_level = Int32.MaxValue Then start_terrain_level = 0

                Dim invert_level As Double = 0
                Dim terrain_level As Double = 0
                ' Only inner nodes change, each invert placed on the straight line between the
                ' fixed ends.
                For i As Integer = _mStartIndex + 1 To _mEndIndex - 1
                    uzel = tabUzel.Feature(_mNodes(i).sellatia_id)
                    invert_level = comp_dwnstr_invert + (_mNodes(i).stationing - _mNodes(_mStartIndex).stationing) * slope
                    terrain_level = sellaTiaObvebexAttributes.GetNodeTerrainLevel(uzel)
                    'if is any terrain level, compute terrain level
                    If terrain_level = Int32.MaxValue Then
                        ' For a node without terrain, a negative old invert has its magnitude
                        ' added to the new invert to give terrain; otherwise terrain is
                        ' interpolated along the terrain slope. Existing terrain levels are kept.
                        terrain_level = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)

                        If terrain_level <> Int32.MaxValue AndAlso terrain_level < 0 Then
                            terrain_level = invert_level + -1 * terrain_level
                        Else
                            terrain_level = start_terrain_level + (_mNodes(i).stationing - _mNodes(_mStartIndex).stationing) * terrain_slope
                        End If

                        'assignee new terrain_level
                        sellaTiaObvebexAttributes.SetNodeTerrainLevel(uzel, Math.Round(terrain_level, 3))
                    End If

                    'assignee new invert_level
                    sellaTiaObvebexAttributes.SetNodeInvertLevel(uzel, Math.Round(invert_level, 3))

                    'delete k_usek levels, when exist stationing
                    'pokud uz existuje jedna soustava k_usek nodes, pak je smazem z storny k_usek a nechavam co bylo zadano -u uzlu
                    If i > _mStartIndex + 1 AndAlso String.Equals(_mLines(i - 1).table, "k_usek") Then
                        ' Line end levels at inner nodes are set to Int32.MaxValue, the "not set"
                        ' value, leaving the level to the node invert: the downstream end of line
                        ' i - 1 when node i - 1 is inner too, and the upstream end of line i - 1
                        ' always.
                        sellaTiaObvebexAttributes.SetPipeDownstreamLevel(_mListOfUsek(i - 1), Int32.MaxValue)
                    End If
                    If String.Equals(_mLines(i - 1).table, "k_usek") Then
                        sellaTiaObvebexAttributes.SetPipeUpstreamLevel(_mListOfUsek(i - 1), Int32.MaxValue)
                    End If
                Next

                ' The last line in the range starts at an inner node, so its downstream level is
                ' cleared as well; the outer ends of the range keep their levels.
                If String.Equals(_mLines(_mEndIndex - 1).table, "k_usek") Then
                    sellaTiaObvebexAttributes.SetPipeDownstreamLevel(_mListOfUsek(_mEndIndex - 1), Int32.MaxValue)
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:RunLineUp", ex)
        End Try
    End Sub

    Private Sub RunUniformSlope()
        Try
            'run function in selected part
            If _mNodes.Count > 1 Then
                Dim slope As Double = 0
                ' The entered slope is in per mille; text that does not parse changes nothing.
                If Double.TryParse(txtSlope.Text, slope) Then
                    'slope must be 1 th/th <> 1000 m
                    slope = slope / 1000
                    'funkce běží mezi vybranými body
                    Dim tabUzel As TypeLib.IFeatureTable = _
                        sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
                    Dim comp_dwnstr_invert As Double = 0
                    Dim comp_upstr_invert As Double = 0

                    'k_usek is hold in direction, when the end nodes is the upstr node
                    If String.Equals(_mLines(_mStartIndex).table, "k_usek") Then
                        comp_dwnstr_invert = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(_mListOfUsek(_mStartIndex), False)
                    Else
                        Dim uzel As TypeLib.IFeature = sellaTiaObvebexAttributes.GetPipeDownstreamNode(_mListOfUsek(_mStartIndex))
                        If uzel IsNot Nothing Then
                            comp_dwnstr_invert = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
                        Else
                            comp_dwnstr_invert = 0
                        End If
                    End If

                    If String.Equals(_mLines(_mEndIndex - 1).table, "k_usek") Then
                        comp_upstr_invert = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(_mListOfUsek(_mEndIndex - 1), False)
                    Else
                        Dim uzel As TypeLib.IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(_mListOfUsek(_mEndIndex - 1))
                        If uzel IsNot Nothing Then
                            comp_upstr_invert = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
                        Else
                            comp_upstr_invert = 0
                        End If
                    End If

                    Dim sum_length As Double = _mNodes(_mEndIndex).stationing - _mNodes(_mStartIndex).stationing
                    Dim slope_comp As Double = 0
                    ' slope_comp is the average slope between the fixed ends, 0 when an end is
                    ' missing or the range has no length.
                    If sum_length <> 0 AndAlso comp_upstr_invert <> Int32.MaxValue AndAlso comp_dwnstr_invert <> Int32.MaxValue Then
                        slope_comp = (comp_upstr_invert - comp_dwnstr_invert) / sum_length
                    End If

                    'prove that new slope is not the same as original slope
                    If Math.Abs(slope - slope_comp) < 0.0001 Then
                        ' A slope within 0.0001 of the average needs no steps, so straight line up
                        ' runs instead, which still requires an inner node.
                        Call RunLineUp()
                    ElseIf slope > slope_comp Then
                        ' A slope above the average cannot reach the upper end, so the user is
                        ' warned and nothing is written.
                        MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_entered_slope_value_too_high"), _
                                        sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), _
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        'for line up is needed zero value instead of int32 max value
                        If comp_dwnstr_invert = Int32.MaxValue Then comp_dwnstr_invert = 0
                        If comp_upstr_invert = Int32.MaxValue Then comp_upstr_invert = 0

                        'slope of line by downstream invert
                        Dim line_level_delta As Double = comp_upstr_invert - comp_dwnstr_invert - slope * sum_length


                        ' line_level_delta is the rise the chosen slope leaves over between the
                        ' ends; with a single line it goes into that line's downstream level, so
                        ' ends 240 and 241 over 100 at 5 leave 0.5 and the line starts at 240.5
                        ' with slope 5.
                        If _mEndIndex - _mStartIndex = 1 Then
                            'just one usek
                            If String.Equals(_mLines(_mStartIndex).table, "k_usek") Then
                                'add k_usek
                                sellaTiaObvebexAttributes.SetPipeDownstreamLevel(_mListOfUsek(_mStartIndex), Math.Round(comp_dwnstr_invert + line_level_delta, 3))
                                sellaTiaObvebexAttributes.SetPipeSlope(_mListOfUsek(_mStartIndex), Math.Round(1000 * slope, 3))
                            End If
                        Else
                            ' With several lines the leftover is split into equal steps, one at
                            ' each inner node; ends 240 and 242 over two lines of 150 at 5 leave 2
                            ' - 1.5 = 0.5 for the single inner node.
                            line_level_delta = line_level_delta / (_mEndIndex - _mStartIndex - 1)
                            For i As Integer = _mStartIndex + 1 To _mEndIndex - 1
                                ' Climbing along line i - 1 at the chosen slope gives node i's
                                ' invert, 240.75 in the example.
                                comp_dwnstr_invert += slope * _mLines(i - 1).stationing
                                'add nodes
                                Dim uzel As TypeLib.IFeature = tabUzel.Feature(_mNodes(i).sellatia_id)
                                sellaTiaObvebexAttributes.SetNodeInvertLevel(uzel, Math.Round(comp_dwnstr_invert, 3))

                                comp_dwnstr_invert += line_level_delta
                                If String.Equals(_mLines(i).table, "k_usek") Then
                                    'add k_usek
                                    sellaTiaObvebexAttributes.SetPipeDownstreamLevel(_mListOfUsek(i), Math.Round(comp_dwnstr_invert, 3))
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:RunUniformSlope", ex)
        End Try
    End Sub
    Private Sub RunAlignUp()
        Try
            If _mNodes.Count > 1 Then
                Dim slope As Double = 0
                If Double.TryParse(txtSlope.Text, slope) Then
                    'slope must be 1 th/th <> 1000 m
                    slope = slope / 1000
                    'funkce běží mezi vybranými body
                    Dim tabUzel As TypeLib.IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
                    ' Align up is anchored at the start node, whose gap between terrain and invert
                    ' fills in later nodes that lack terrain.
                    Dim uzel As TypeLib.IFeature = tabUzel.Feature(_mNodes(_mStartIndex).sellatia_id)
                    Dim invert_level As Double = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
                    Dim terrain_level As Double = sellaTiaObvebexAttributes.GetNodeTerrainLevel(uzel)

                    Dim level_diff As Double = 0
                    ' The gap falls back to 2 when either level is missing or terrain is not above
                    ' invert.
                    If invert_level <> Int32.MaxValue AndAlso terrain_level <> Int32.MaxValue Then
                        level_diff = terrain_level - invert_level
                    End If
                    'prove that terrain level is not below invert_level
                    If level_diff <= 0 Then level_diff = 2

                    ' The running level starts at the downstream level of the first line in the
                    ' range, 0 when missing, whatever that line's table.
                    Dim start_invert_level As Double = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(_mListOfUsek(_mStartIndex), False)
                    If start_invert_level = Int32.MaxValue Then start_invert_level = 0
                    'add to all nodes new slope
                    For i As Integer = _mStartIndex + 1 To _mEndIndex
                        ' Each node from start + 1 up to and including the end gets the level
                        ' raised by the slope over the line below it: 240.00 with lines of 50 and
                        ' 80 at 5 gives 240.25, then 240.65.
                        start_invert_level += slope * _mLines(i - 1).stationing
                        uzel = tabUzel.Feature(_mNodes(i).sellatia_id)
                        terrain_level = sellaTiaObvebexAttributes.GetNodeTerrainLevel(uzel)

                        'add nodes
                        'pokud neni terrain_level nastaven, pridej ho podle invert_level
                        'pokud se dostane invert_level nad terrain_level, pak vem ze je invert_level menší než nula, sloup invertu je
                        'odsazen od dnoty terrain_level o hodnotu invert_level
                        If terrain_level = Int32.MaxValue Then
                            ' Missing terrain is filled from the new invert, plus the magnitude of
                            ' a negative old invert, otherwise plus the start node's gap.
                            invert_level = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
                            If invert_level <> Int32.MaxValue AndAlso invert_level < 0 Then
                                sellaTiaObvebexAttributes.SetNodeTerrainLevel(uzel, Math.Round(start_invert_level + -1 * invert_level, 3))
                            Else
                                sellaTiaObvebexAttributes.SetNodeTerrainLevel(uzel, Math.Round(start_invert_level + level_diff, 3))
                            End If
                        End If
                        sellaTiaObvebexAttributes.SetNodeInvertLevel(uzel, Math.Round(start_invert_level, 3))

                        'add k_usek
                        If String.Equals(_mLines(i - 1).table, "k_usek") Then
                            ' Line end levels touching changed nodes are set to Int32.MaxValue,
                            ' except the downstream level of the first line, which is the anchor.
                            sellaTiaObvebexAttributes.SetPipeUpstreamLevel(_mListOfUsek(i - 1), Int32.MaxValue)
                        End If
                        If i < _mEndIndex AndAlso String.Equals(_mLines(i).table, "k_usek") Then
                            sellaTiaObvebexAttributes.SetPipeDownstreamLevel(_mListOfUsek(i), Int32.MaxValue)
                        End If

                    Next

                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:RunAlignUp", ex)
        End Try
    End Sub
    Private Sub RunAlignDown()
        Try
            If _mNodes.Count > 1 Then
                Dim slope As Double = 0
                If Double.TryParse(txtSlope.Text, slope) Then
                    'slope must be 1 th/th <> 1000 m
                    slope = slope / 1000
                    'funkce běží mezi vybranými body
                    Dim tabUzel As TypeLib.IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
                    ' Align down mirrors align up, anchored at the end node and working downstream
                    ' to the start node inclusive, with the end node's terrain gap.
                    Dim uzel As TypeLib.IFeature = tabUzel.Feature(_mNodes(_mEndIndex).sellatia_id)
                    Dim invert_level As Double = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
                    Dim terrain_level As Double = sellaTiaObvebexAttributes.GetNodeTerrainLevel(uzel)

                    Dim level_diff As Double = 0
                    If invert_level <> Int32.MaxValue AndAlso terrain_level <> Int32.MaxValue Then
                        level_diff = terrain_level - invert_level
                    End If
                    'prove that terrain level is not below invert_level
                    If level_diff <= 0 Then level_diff = 2

                    ' The running level starts at the upstream level of the last line in the
                    ' range, 0 when missing.
                    Dim start_invert_level As Double = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(_mListOfUsek(_mEndIndex - 1), False)
                    If start_invert_level = Int32.MaxValue Then start_invert_level = 0
                    'add to all nodes new slope
                    For i As Integer = _mEndIndex - 1 To _mStartIndex Step -1
                        ' Each node gets the level lowered by the slope over the line above it:
                        ' 242.00 with lines of 80 and then 50 at 5 gives 241.60, then 241.35.
                        start_invert_level -= slope * _mLines(i).stationing
                        uzel = tabUzel.Feature(_mNodes(i).sellatia_id)
                        terrain_level = sellaTiaObvebexAttributes.GetNodeTerrainLevel(uzel)

                        'add nodes
                        'pokud neni terrain_level nastaven, pridej ho podle invert_level
                        'pokud se dostane invert_level nad terrain_level, pak vem ze je invert_level menší než nula, sloup invertu je
                        'odsazen od dnoty terrain_level o hodnotu invert_level
                        If terrain_level = Int32.MaxValue Then
                            invert_level = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
                            If invert_level <> Int32.MaxValue AndAlso invert_level < 0 Then
                                sellaTiaObvebexAttributes.SetNodeTerrainLevel(uzel, Math.Round(start_invert_level + -1 * invert_level, 3))
                            Else
                                sellaTiaObvebexAttributes.SetNodeTerrainLevel(uzel, Math.Round(start_invert_level + level_diff, 3))
                            End If
                        End If
                        sellaTiaObvebexAttributes.SetNodeInvertLevel(uzel, Math.Round(start_invert_level, 3))

                        'add k_usek
                        If String.Equals(_mLines(i).table, "k_usek") Then
                            ' Line ends at changed nodes are cleared, except the upstream level of
                            ' the last line in the range, which is the anchor.
                            sellaTiaObvebexAttributes.SetPipeDownstreamLevel(_mListOfUsek(i), Int32.MaxValue)
                            If i < _mEndIndex - 1 Then sellaTiaObvebexAttributes.SetPipeUpstreamLevel(_mListOfUsek(i), Int32.MaxValue)
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:RunAlignDown", ex)
        End Try
    End Sub

    Private Sub RunMoveUp()
        Try
            If _mNodes.Count > 1 Then
                Dim slope As Double = 0
                ' The entered value is a plain shift in level units and is not divided by 1000.
                If Double.TryParse(txtSlope.Text, slope) Then
                    'funkce běží mezi vybranými body
                    Dim tabUzel As TypeLib.IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
                    Dim uzel As TypeLib.IFeature
                    Dim level As Double

                    'add to all nodes new slope
                    For i As Integer = _mStartIndex To _mEndIndex
                        'add nodes
                        uzel = tabUzel.Feature(_mNodes(i).sellatia_id)
                        ' Each node from start to end inclusive is shifted in invert and terrain;
                        ' a missing level counts as 0, so it becomes the shift value itself.
                        level = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
                        If level = Int32.MaxValue Then level = 0
                        sellaTiaObvebexAttributes.SetNodeInvertLevel(uzel, Math.Round(level + slope, 3))

                        level = sellaTiaObvebexAttributes.GetNodeTerrainLevel(uzel)
                        If level = Int32.MaxValue Then level = 0
                        sellaTiaObvebexAttributes.SetNodeTerrainLevel(uzel, Math.Round(level + slope, 3))

                        'add crossing_points levels
                        If (i <> _mEndIndex) AndAlso String.Equals(_mLines(i).table, "k_usek") Then
                            'add downstr crossing_point_index
                            level = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(_mListOfUsek(i), True)
                            ' End levels of k_usek lines inside the range shift with the nodes
                            ' only when set; lines outside the range and unset levels stay as they
                            ' are.
                            If level <> Int32.MaxValue Then
                                sellaTiaObvebexAttributes.SetPipeDownstreamLevel(_mListOfUsek(i), Math.Round(level + slope, 3))
                            End If

                            'add upstr crossing_point_index
                            level = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(_mListOfUsek(i), True)
                            If level <> Int32.MaxValue Then
                                sellaTiaObvebexAttributes.SetPipeUpstreamLevel(_mListOfUsek(i), Math.Round(level + slope, 3))
                            End If
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProf:RunMoveUp", ex)
        End Try
    End Sub

End Class
