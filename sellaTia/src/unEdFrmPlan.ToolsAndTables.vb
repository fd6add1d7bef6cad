' Holds the plan form's toolbar and table plumbing around its canvas object, objCanvas. Button
' clicks and public calls either change the canvas working mode or forward table, zoom, print and
' redraw requests to objCanvas. The form then refreshes its list box, its combos, the info text
' and the scale label. listTableNames is taken from objCanvas.Tables in TableListRefresh, and it
' must be filled before FillToolTableCombo reads it. localListOfToolTables and
' localListOfToolSubTypes run parallel to the toolTable and toolSubType items, so a combo's
' SelectedIndex is also the index into its list.
Imports sellaTia.TypeLib

Partial Class unEdFrmPlan
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region "internals"

#Region "eventy toolmenu - specifick modes"
    ''' <summary>
    ''' Each of the four special-edit handlers only passes its mode to SetWorkingMode. These modes
    ''' are not among the point-editing modes there, so clicking the button of the mode already
    ''' active switches to wmNoMode. Errors are written to the global error log and do not reach the
    ''' toolbar.
    ''' </summary>
    Private Sub toolSpecEditLineTrim_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolSpecEditLineTrim.Click
        Try
            SetWorkingMode(enumWorkingMode.wmEditLineTrim)
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:toolSpecEditLineTrim_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub toolSpecEditLineExtend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolSpecEditLineExtend.Click
        Try
            SetWorkingMode(enumWorkingMode.wmEditLineExtend)
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:toolSpecEditLineExtend_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub toolSpecEditJoin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolSpecEditJoin.Click
        Try
            SetWorkingMode(enumWorkingMode.wmEditJoin)
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:toolSpecEditJoin_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub toolSpecEditCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolSpecEditCut.Click
        Try
            SetWorkingMode(enumWorkingMode.wmEditCut)
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:toolSpecEditCut_Click", ex, "", "unEd")
        End Try
    End Sub
#End Region

#End Region

#Region "publics"

    ''' <summary>
    ''' Adds the table to the canvas with its display flags, then rebuilds listTableNames and the
    ''' list box from the canvas. When the new table is the only one (Tables.Count = 1), the view
    ''' zooms to the full extent so the first data is visible. Otherwise it redraws at the current
    ''' zoom. Without a canvas nothing happens.
    ''' </summary>
    Public Sub TableAdd(ByVal strTableName As String, Optional ByVal show As Boolean = True, Optional ByVal Snap_mouse As Boolean = False, Optional ByVal draw_vertex As Boolean = False, Optional ByVal draw_default As Boolean = False, Optional ByVal draw_direction_array As Boolean = False, Optional ByVal thematic_name As String = "")
        Try
            If IsNothing(objCanvas) Then Exit Sub

            objCanvas.TableAdd(strTableName, show, Snap_mouse, draw_vertex, draw_default, draw_direction_array, thematic_name)

            TableListRefresh()

            If objCanvas.Tables.Count = 1 Then
                PublicZoomAll()
            Else
                PublicRedrawAll()
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:TableAdd", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' After removal the list is rebuilt and the view is redrawn at the current zoom rectangle.
    ''' Nothing re-zooms, even when the last table goes.
    ''' </summary>
    Public Sub TableRemove(ByVal strTableName As String)
        Try
            If IsNothing(objCanvas) Then Exit Sub

            objCanvas.TableRemove(strTableName)

            TableListRefresh()

            PublicRedrawAll()
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:TableRemove", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the listTableNames field itself. That is whatever objCanvas.Tables gave at the last
    ''' TableListRefresh, so it can be stale until the next refresh.
    ''' </summary>
    Public Function GetListOfCanvasTables() As List(Of structCanvasTable)
        Return listTableNames
    End Function

    Public Function GetZoomRect() As Rectangle
        ' Rectangle is a structure, so returning Nothing here yields an empty rectangle rather
        ' than a null reference.
        If IsNothing(objCanvas) Then Return Nothing
        Return objCanvas.ZoomRect
    End Function

    ''' <summary>
    ''' The new rectangle is stored on the canvas at once. The redraw is skipped while the form is
    ''' not shown, so it only takes effect on the next redraw after that.
    ''' </summary>
    Public Sub SetZoomRect(ByVal rect As Rectangle)
        If IsNothing(objCanvas) Then Exit Sub
        objCanvas.ZoomRect = rect
        Me.PublicRedrawAll()
    End Sub

    ''' <summary>
    ''' Draws onto a printer or plotter Graphics with the given margins, size and scale. The
    ''' canvas's margin, scale rate and zoom rectangle are saved first and put back after the
    ''' Redraw. This undoes any change made while drawing at the print size, so the screen view
    ''' keeps its own values. The screen is then redrawn with them.
    ''' </summary>
    Public Sub PrinterPlotter(ByVal ptMargins As Point, ByVal px_width As Integer, ByVal px_height As Integer, ByVal hDc As Graphics, Optional ByVal DemandedScale As Integer = 0, Optional ByVal bPrintPlot As Boolean = False)
        Dim pointTopLeftXY As Point
        Dim scale_rate As Double
        Dim zoom_rect As Rectangle
        Try
            If IsNothing(objCanvas) Then Exit Sub

            'ulozeni z objCanvas
            pointTopLeftXY = objCanvas.MarginXY
            scale_rate = objCanvas.ScaleRate
            zoom_rect = objCanvas.ZoomRect

            'nastavime rozmery praveho a spodniho okraje
            objCanvas.MarginXY = ptMargins

            objCanvas.Redraw(px_width, px_height, DemandedScale, hDc, bPrintPlot)

            'vratime hodnoty zpet
            objCanvas.MarginXY = pointTopLeftXY
            objCanvas.ScaleRate = scale_rate
            objCanvas.ZoomRect = zoom_rect

            Me.PublicRedrawAll()
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:PrinterPlotter", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Renders the canvas at the current picture box size, or returns Nothing when there is no
    ''' canvas.
    ''' </summary>
    Public Function GetImage() As Image
        If IsNothing(objCanvas) Then Return Nothing
        Return objCanvas.GetImage(picPic.Width, picPic.Height)
    End Function

    ''' <summary>
    ''' Skipped until the form has been shown (mIsShown) and while there is no canvas.
    ''' Application.DoEvents lets queued window messages run before picPic's size is read. The
    ''' canvas draws at that size with bPrintPlot False, and Refresh makes the picture box repaint.
    ''' SetScaleStatus then updates the scale label and the plan's stored zoom rectangle.
    ''' </summary>
    Public Sub PublicRedrawAll(Optional ByVal DemandedScale As Integer = 0, Optional ByRef hDc As Graphics = Nothing)
        Try
            If IsNothing(objCanvas) OrElse Not mIsShown Then Exit Sub
            Application.DoEvents()
            objCanvas.Redraw(picPic.Width, picPic.Height, DemandedScale, hDc, False)
            picPic.Refresh()
            Me.SetScaleStatus()
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:PublicRedrawAll", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the mode on the canvas directly. Unlike SetWorkingMode it has no re-click toggle and
    ''' leaves the toolbar buttons and the info text unchanged.
    ''' </summary>
    Public Sub PublicWorkingMode(ByVal eWorkingMode As enumWorkingMode)
        Try
            If Not IsNothing(objCanvas) Then
                objCanvas.WorkingMode = eWorkingMode
                objCanvas.RefreshWorkingMode(picPic)
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:SetWorkingMode", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Lets the canvas zoom to full extent against picPic, then updates the scale label. Like
    ''' PublicRedrawAll, it does nothing before the form is shown.
    ''' </summary>
    Public Sub PublicZoomAll()
        Try
            If IsNothing(objCanvas) OrElse Not mIsShown Then Exit Sub

            objCanvas.PublicZoomAll(picPic)
            Me.SetScaleStatus()
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:ZoomAll", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike PublicZoomAll, there is no mIsShown check here; only a missing canvas stops it.
    ''' </summary>
    Public Sub PublicZoomSelected()
        Try
            If IsNothing(objCanvas) Then Exit Sub

            objCanvas.PublicZoomSelected(picPic)
            Me.SetScaleStatus()
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:PublicZoomSelected", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Passes the table name and object index to the canvas together with picPic, so the canvas can
    ''' use the picture box.
    ''' </summary>
    Public Sub PublicSetJustEditedObject(ByVal table_name As String, ByVal object_index As Integer, Optional ByVal IsJustEdited As Boolean = False)
        Try
            If Not IsNothing(objCanvas) Then
                objCanvas.SetJustEditedObject(picPic, table_name, object_index, IsJustEdited)
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:SetJustEditedObject", ex, "", "unEd")
        End Try
    End Sub
#End Region

#Region "privates"
    ''' <summary>
    ''' Has no canvas null check, so it needs objCanvas to be set. In wmAdd it calls AddNew and then
    ''' sets the geometry type from the first add tool that is both enabled and checked, tested in
    ''' the order point, line, spline, polygon, circle, rectangle. If none qualifies, the type is
    ''' not set. In delete and edit modes it calls AddStorno with ClearEdited. Any other mode does
    ''' nothing.
    ''' </summary>
    Private Sub RefreshWorkingModeActions(Optional ByVal ClearEdited As Boolean = True)
        If objCanvas.WorkingMode = enumWorkingMode.wmAdd Then
            objCanvas.AddNew(picPic)

            If toolAddPoint.Enabled AndAlso toolAddPoint.Checked Then
                objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.POINT)
            ElseIf toolAddLine.Enabled AndAlso toolAddLine.Checked Then
                objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.UsekObjekt)
            ElseIf toolAddSpline.Enabled AndAlso toolAddSpline.Checked Then
                objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.GRIP)
            ElseIf toolAddPolygon.Enabled AndAlso toolAddPolygon.Checked Then
                objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.enumPolygon)
            ElseIf toolAddCircle.Enabled AndAlso toolAddCircle.Checked Then
                objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.ELLIPSE)
            ElseIf toolAddRectangle.Enabled AndAlso toolAddRectangle.Checked Then
                objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.BOX)
            End If
        ElseIf objCanvas.WorkingMode = enumWorkingMode.unEdDeleteMode Then
            objCanvas.AddStorno(picPic, ClearEdited)
        ElseIf objCanvas.WorkingMode = enumWorkingMode.wmEdit Then
            objCanvas.AddStorno(picPic, ClearEdited)
        End If
    End Sub

    ''' <summary>
    ''' Fills lstList from the canvas table list, filtered by cbCanvasTable. Index 0 shows names
    ''' found in objTables or objGrids, index 1 names found in objRasters, and any other index shows
    ''' none. Example: tables A (in objTables) and R (in objRasters) with index 0 list only A, and
    ''' listOfDisplayedTableNamesIndexes becomes [0].
    ''' </summary>
    Private Sub TableListRefresh()
        Try
            If objCanvas Is Nothing Then Exit Sub

            ' The canvas collection is kept here for FillToolTableCombo and GetListOfCanvasTables
            ' to read later.
            listTableNames = objCanvas.Tables

            'naplneni listboxu
            With lstList
                .Items.Clear()
                listOfDisplayedTableNamesIndexes.Clear()
                For i = 0 To listTableNames.Count - 1
                    If cbCanvasTable.SelectedIndex = 0 Then
                        'vector
                        If objTables.ContainsKey(listTableNames(i).Name) OrElse objGrids.ContainsKey(listTableNames(i).Name) Then
                            ' Each listbox row gets one entry here, holding that row's position in
                            ' listTableNames. It is added first: Mono draws the row as it is added.
                            listOfDisplayedTableNamesIndexes.Add(i)
                            .Items.Add(listTableNames(i).Name)
                        End If
                    ElseIf cbCanvasTable.SelectedIndex = 1 Then
                        'raster
                        If objRasters.ContainsKey(listTableNames(i).Name) Then
                            listOfDisplayedTableNamesIndexes.Add(i)
                            .Items.Add(listTableNames(i).Name)
                        End If
                    End If
                Next i
                ' An empty list gets one blank row so the box is never empty. That row has no
                ' entry in listOfDisplayedTableNamesIndexes.
                If .Items.Count < 1 Then .Items.Add("")
            End With
            picShow.Refresh()
            lstList.BringToFront()
            lstList.Refresh()
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:TableListRefresh", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Re-selecting the current mode acts as a switch. wmEditInsertPoint or wmEditDeletePoint fall
    ''' back to wmEdit, and every other mode falls back to wmNoMode. Example: in ZoomIn, clicking
    ''' ZoomIn gives wmNoMode; in wmEditInsertPoint, picking it again gives wmEdit. The canvas gets
    ''' the final mode before the toolbar is reset and rebuilt.
    ''' </summary>
    Private Sub SetWorkingMode(ByVal eWorkingMode As enumWorkingMode)
        Dim strSelectedTable As String
        Dim intSelectedSubtype As Integer
        Dim strText As String
        Dim bToggle As Boolean

        Try
            If IsNothing(objCanvas) Then Exit Sub

            strText = ""

            'purvodni mod je nyni novy. Funkcni prepinac
            If objCanvas.WorkingMode = eWorkingMode Then
                bToggle = False
                Select Case eWorkingMode
                    Case enumWorkingMode.wmEditInsertPoint, enumWorkingMode.wmEditDeletePoint
                        bToggle = True
                End Select

                'nastaveni na zadny mod
                If bToggle Then
                    eWorkingMode = enumWorkingMode.wmEdit
                Else
                    eWorkingMode = enumWorkingMode.wmNoMode
                End If
            End If
            objCanvas.WorkingMode = eWorkingMode
            objCanvas.RefreshWorkingMode(picPic)

            'all to default
            toolInfoEdit.Checked = False
            toolInfoMeasure.Checked = False

            toolSelectionByMouse.Checked = False
            toolSelectionByPolygon.Checked = False
            toolSelectionBetween.Checked = False
            toolSelectionTreeUp.Checked = False
            toolSelectionTreeDown.Checked = False
            toolSelectionMove.Checked = False

            toolZoomIn.Checked = False
            toolZoomOut.Checked = False

            toolAdd.Checked = False

            toolAddPoint.Checked = False
            toolAddPoint.Enabled = False

            toolAddLine.Checked = False
            toolAddLine.Enabled = False

            toolAddSpline.Checked = False
            toolAddSpline.Enabled = False

            toolAddPolygon.Checked = False
            toolAddPolygon.Enabled = False

            toolAddCircle.Checked = False
            toolAddCircle.Enabled = False

            toolAddRectangle.Checked = False
            toolAddRectangle.Enabled = False

            toolDelete.Checked = False

            toolTable.Enabled = False
            ' The selected table name and subtype code are saved before both combos are cleared,
            ' so FillToolTableCombo can select them again. -999999 stands for no subtype.
            strSelectedTable = String.Empty
            If toolTable.SelectedIndex > -1 Then strSelectedTable = localListOfToolTables(toolTable.SelectedIndex)
            toolTable.Items.Clear()
            toolSubType.Enabled = False
            intSelectedSubtype = -999999
            If toolSubType.SelectedIndex > -1 Then intSelectedSubtype = localListOfToolSubTypes(toolSubType.SelectedIndex)
            toolSubType.Items.Clear()

            toolEdit.Checked = False

            toolSpecEditLineTrim.Checked = False
            toolSpecEditLineExtend.Checked = False
            toolSpecEditJoin.Checked = False
            toolSpecEditCut.Checked = False

            '------------------------------------------

            strText = unEdLanguage.UpdateLanguageOfItem("unEdFrmPlan.working_mode")

            Select Case eWorkingMode
                Case enumWorkingMode.wmNoMode
                    strText &= unEdLanguage.UpdateLanguageOfItem("unEdFrmPlan.wmNoMode")

                Case enumWorkingMode.ZoomIn
                    toolZoomIn.Checked = True
                    strText &= toolZoomIn.ToolTipText

                Case enumWorkingMode.wmZoomOut
                    toolZoomOut.Checked = True
                    strText &= toolZoomOut.ToolTipText

                Case enumWorkingMode.ZoomPan
                    strText &= unEdLanguage.UpdateLanguageOfItem("unEdFrmPlan.wmZoomPan")

                Case enumWorkingMode.wmInfo
                    toolInfoEdit.Checked = True
                    strText &= toolInfoEdit.ToolTipText

                Case enumWorkingMode.InfoMeasure
                    toolInfoMeasure.Checked = True
                    strText &= toolInfoMeasure.ToolTipText

                Case enumWorkingMode.wmSelect
                    toolSelectionByMouse.Checked = True
                    strText &= unEdLanguage.UpdateLanguageOfItem("unEdFrmPlan.wmSelect")

                Case enumWorkingMode.SelectFeatureByPolygon
                    toolSelectionByPolygon.Checked = True
                    strText &= toolSelectionByPolygon.ToolTipText

                Case enumWorkingMode.wmSelectBetween
                    toolSelectionBetween.Checked = True
                    strText &= toolSelectionBetween.ToolTipText

                Case enumWorkingMode.wmSelectTreeUp
                    toolSelectionTreeUp.Checked = True
                    strText &= toolSelectionTreeUp.ToolTipText

                Case enumWorkingMode.wmSelectTreeDown
                    toolSelectionTreeDown.Checked = True
                    strText &= toolSelectionTreeDown.ToolTipText

                Case enumWorkingMode.SelectFeatureMove
                    toolSelectionMove.Checked = True
                    strText &= toolSelectionMove.ToolTipText

                ' Add mode enables both combos. The table combo is rebuilt without annotation
                ' tables (False), keeping the saved table and subtype if still listed.
                Case enumWorkingMode.wmAdd
                    toolAdd.Checked = True
                    toolTable.Enabled = True
                    toolSubType.Enabled = True
                    strText &= toolAdd.ToolTipText
                    Call FillToolTableCombo(False, strSelectedTable, intSelectedSubtype)

                ' Delete mode also lists annotation tables. It marks the selected table and the
                ' saved subtype on the canvas as edited, with object index -1.
                Case enumWorkingMode.unEdDeleteMode
                    toolDelete.Checked = True
                    toolTable.Enabled = True
                    strText &= toolDelete.ToolTipText
                    Call FillToolTableCombo(True, strSelectedTable, intSelectedSubtype)
                    objCanvas.SetEdited(localListOfToolTables(toolTable.SelectedIndex), intSelectedSubtype, -1)

                Case enumWorkingMode.wmEdit
                    toolEdit.Checked = True
                    toolTable.Enabled = True

                    ' The edited object index is read before the table combo is rebuilt. It is
                    ' then handed back to SetEdited with the newly selected table, and the view is
                    ' redrawn.
                    Dim lEditedObjIndex As Integer = objCanvas.GetEditedObjectIndex()

                    Call FillToolTableCombo(True, strSelectedTable, intSelectedSubtype)
                    Call SetEnabledEditingFunctions()
                    strText &= toolEdit.ToolTipText

                    objCanvas.SetEdited(localListOfToolTables(toolTable.SelectedIndex), intSelectedSubtype, lEditedObjIndex)
                    PublicRedrawAll()

                ' The special edit modes only check their own button; the table and subtype combos
                ' stay disabled and empty.
                Case enumWorkingMode.wmEditLineTrim
                    toolSpecEditLineTrim.Checked = True
                    strText &= toolSpecEditLineTrim.ToolTipText

                Case enumWorkingMode.wmEditLineExtend
                    toolSpecEditLineExtend.Checked = True
                    strText &= toolSpecEditLineExtend.ToolTipText

                Case enumWorkingMode.wmEditJoin
                    toolSpecEditJoin.Checked = True
                    strText &= toolSpecEditJoin.ToolTipText

                Case enumWorkingMode.wmEditCut
                    toolSpecEditCut.Checked = True
                    strText &= toolSpecEditCut.ToolTipText
            End Select

            Me.info.Text = strText
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:SetWorkingMode", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Works only in wmAdd and wmEdit. In both, the selected table is found by mapping
    ''' toolTable.SelectedIndex through localListOfToolTables into objTables.
    ''' </summary>
    Private Sub SetEnabledEditingFunctions()
        Try
            If IsNothing(objCanvas) Then Exit Sub

            ' Every add tool is reset first. Then only the tools that fit the selected table's
            ' feature type are enabled and the default one is clicked: Point gives point; Edge
            ' gives line and spline, with line checked; Region gives polygon, circle and
            ' rectangle, with polygon checked.
            If objCanvas.WorkingMode = enumWorkingMode.wmAdd Then
                toolAddPoint.Checked = False
                toolAddPoint.Enabled = False
                toolAddLine.Checked = False
                toolAddLine.Enabled = False
                toolAddSpline.Checked = False
                toolAddSpline.Enabled = False
                toolAddPolygon.Checked = False
                toolAddPolygon.Enabled = False
                toolAddCircle.Checked = False
                toolAddCircle.Enabled = False
                toolAddRectangle.Checked = False
                toolAddRectangle.Enabled = False

                ' The add-tool handlers are called directly with a dummy sender and arguments,
                ' just as a user click would run them.
                If objTables(localListOfToolTables(toolTable.SelectedIndex)).FeatureType = enumFeatureType.Point Then
                    toolAddPoint.Enabled = True
                    toolAddPoint_Click(New Object, New System.EventArgs)
                ElseIf objTables(localListOfToolTables(toolTable.SelectedIndex)).FeatureType = enumFeatureType.Edge Then
                    toolAddLine.Enabled = True
                    toolAddSpline.Enabled = True
                    toolAddLine_Click(New Object, New System.EventArgs)
                ElseIf objTables(localListOfToolTables(toolTable.SelectedIndex)).FeatureType = enumFeatureType.Region Then
                    toolAddPolygon.Enabled = True
                    toolAddCircle.Enabled = True
                    toolAddRectangle.Enabled = True
                    toolAddPolygon_Click(New Object, New System.EventArgs)
                End If

            ElseIf objCanvas.WorkingMode = enumWorkingMode.wmEdit Then


                ' In edit mode the insert-point and delete-point context menu items are on only
                ' for Edge and Region tables; Point tables leave both off.
                ctxMenuEditInsertPoint.Enabled = False
                ctxMenuEditDeletePoint.Enabled = False

                If toolTable.Items.Count > 0 Then
                    If objTables(localListOfToolTables(toolTable.SelectedIndex)).FeatureType = enumFeatureType.Edge Then
                        ctxMenuEditInsertPoint.Enabled = True
                        ctxMenuEditDeletePoint.Enabled = True
                    ElseIf objTables(localListOfToolTables(toolTable.SelectedIndex)).FeatureType = enumFeatureType.Region Then
                        ctxMenuEditInsertPoint.Enabled = True
                        ctxMenuEditDeletePoint.Enabled = True
                    End If
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:SedEnabledEditingFunctions", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds toolTable and localListOfToolTables in step: the combo shows each table's
    ''' Description, and the list keeps the name at the same index. A table qualifies if it is shown
    ''' and in objTables. When bEditSystemFeaturesOnly is set, only tables passing
    ''' IsSystemFeatureTable qualify; otherwise all do. Tables with a database data source are
    ''' always dropped. Without AllowAnnotation, a table for which GetSourceTableOfAnnotationTable
    ''' returns a non-empty name is also dropped.
    ''' </summary>
    Private Sub FillToolTableCombo(Optional ByVal AllowAnnotation As Boolean = False, Optional ByVal strSelectedTable As String = "", Optional ByVal intSelectedSubtype As Integer = -999999)
        Dim bSystemTable As Boolean

        Try
            bSystemTable = False

            Dim cbColl As System.Windows.Forms.ComboBox.ObjectCollection

            cbColl = toolTable.Items
            cbColl.Clear()
            localListOfToolTables.Clear()
            For i = 0 To listTableNames.Count - 1
                If listTableNames(i).Show AndAlso objTables.ContainsKey(listTableNames(i).Name) Then
                    bSystemTable = IsSystemFeatureTable(listTableNames(i).Name)
                    If Not bEditSystemFeaturesOnly Then
                        bSystemTable = True
                    End If
                    If objTables(listTableNames(i).Name).DataSourceType = enumDataSourceType.dstDATABASE Then bSystemTable = False

                    If bSystemTable Then
                        If AllowAnnotation Then
                            cbColl.Add(objTables(listTableNames(i).Name).Description)
                            localListOfToolTables.Add(listTableNames(i).Name)
                        Else
                            If GetSourceTableOfAnnotationTable(listTableNames(i).Name).Length < 1 Then
                                cbColl.Add(objTables(listTableNames(i).Name).Description)
                                localListOfToolTables.Add(listTableNames(i).Name)
                            End If
                        End If
                    End If
                End If
            Next i
            ' The saved name is selected if it is still listed, otherwise the first item. Example:
            ' list [A, B, C] with saved "B" selects 1, with "X" selects 0. The subtype code goes
            ' into Tag only. With no items, nothing is selected and Tag is left as it was.
            If toolTable.Items.Count > 0 Then
                Dim intSelectionIndexOfItem As Integer
                intSelectionIndexOfItem = 0
                If strSelectedTable.Length > 0 Then
                    If localListOfToolTables.Contains(strSelectedTable) Then
                        intSelectionIndexOfItem = localListOfToolTables.IndexOf(strSelectedTable)
                    End If
                End If
                toolTable.SelectedIndex = intSelectionIndexOfItem
                toolTable.Tag = intSelectedSubtype
            End If
            cbColl = Nothing

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:FillToolTableCombo", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Clears both subtype stores, then stops if no table is selected or the combo is disabled.
    ''' Subtypes come from the table named by the selected table's "SUB_TYPE" data relation. Each
    ''' row adds its show_column value to the combo and its rel_column code to
    ''' localListOfToolSubTypes at the same index.
    ''' </summary>
    Private Sub FillToolSubTypeCombo(Optional ByVal intSelectedSubtype As Integer = -999999)
        Dim intRelationIndex As Integer
        Dim intTableIndex As Integer
        Dim intCode As Integer
        Dim dr As DataRow

        Try
            toolSubType.Items.Clear()
            localListOfToolSubTypes.Clear()

            If toolTable.Items.Count <= 0 Then Exit Sub
            If toolTable.SelectedIndex <= -1 Then Exit Sub
            If toolSubType.Enabled = False Then Exit Sub

            intRelationIndex = GetDataRelationIndex(localListOfToolTables(toolTable.SelectedIndex), "SUB_TYPE")
            If intRelationIndex <= -1 Then Exit Sub

            ' GetTableIndex only confirms the related table exists; its rows are then read through
            ' objTables by name.
            intTableIndex = GetTableIndex(objDataRelations(intRelationIndex).rel_table, 0)
            If intTableIndex <= -1 Then Exit Sub
            If objTables(objDataRelations(intRelationIndex).rel_table).DataTable.Rows.Count <= 0 Then Exit Sub

            For i = 0 To objTables(objDataRelations(intRelationIndex).rel_table).DataTable.Rows.Count - 1
                dr = objTables(objDataRelations(intRelationIndex).rel_table).DataTable.Rows(i)
                toolSubType.Items.Add(dr.Item(objDataRelations(intRelationIndex).show_column))
                ' A value CInt cannot convert raises an exception. The catch then ends the loop,
                ' and the rows added so far stay.
                intCode = CInt(dr.Item(objDataRelations(intRelationIndex).rel_column))
                localListOfToolSubTypes.Add(intCode)
            Next i

            ' The first subtype is selected by default. A saved code selects its position, or -1
            ' (no selection) when absent. Example: codes [10, 20, 30] with saved 20 give 1, with
            ' 40 give -1, and with -999999 stay at 0.
            toolSubType.SelectedIndex = 0

            If intSelectedSubtype <> -999999 Then
                Dim intSelectionIndexOfItem As Integer
                intSelectionIndexOfItem = -1
                If localListOfToolSubTypes.Contains(intSelectedSubtype) Then
                    intSelectionIndexOfItem = localListOfToolSubTypes.IndexOf(intSelectedSubtype)
                End If
                toolSubType.SelectedIndex = intSelectionIndexOfItem
            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:FillToolSubTypeCombo", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the scale as "1:n" and stores the canvas zoom rectangle in the plan named mPlanName.
    ''' Every redraw or zoom that calls this therefore keeps that plan's saved view current. Without
    ''' a canvas the label shows "1:0".
    ''' </summary>
    Private Sub SetScaleStatus()
        Dim dPPM As Integer
        Try

            dPPM = 0
            If Not IsNothing(objCanvas) Then

                'Pocet pixelu na milimetr v realu (prevod na metry)
                dPPM = CInt(objCanvas.GetNoPixelsInMM() / (objCanvas.ScaleRate / 10))

                If dPPM < 0 Then dPPM = 0

                If mPlanName.Length > 0 Then
                    If objPlans.ContainsKey(mPlanName) Then
                        objPlans(mPlanName).ZoomRect = objCanvas.ZoomRect
                    End If
                End If
            End If
            Me.scalefactor.Text = ("1:" & CStr(dPPM))

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmPlan:SetScaleStatus", ex, "", "unEd")
        End Try
    End Sub

#End Region

End Class
