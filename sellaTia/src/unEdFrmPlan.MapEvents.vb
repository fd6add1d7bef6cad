' Connects the plan picture box and its toolbars to the shared canvas object objCanvas. Mouse,
' wheel and paint events go to the canvas, and toolbar buttons become working-mode changes or snap
' and shape settings. A right mouse-up may open the add, edit or info context menu instead of
' reaching the canvas; the menu items then call the matching canvas action, refresh the
' working-mode actions and redraw. mMouseUpButtonRightPoint carries the right-click position from
' the mouse-up to the insert-point and delete-point items, and the info item's Tag carries the
' clicked feature. Errors inside the Try blocks are logged through GlobalWriteError under the
' handler's name.
Imports sellaTia.TypeLib


Partial Friend Class unEdFrmPlan
  Inherits WeifenLuo.WinFormsUI.Docking.DockContent


#Region "INTERACTIVE EVENTS OF PICBOX"

  ''' <summary>
  ''' Hands the move event to the canvas together with the coor and info status items; nothing
  ''' happens until a canvas exists.
  ''' </summary>
  Private Sub picPic_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picPic.MouseMove
    If Not objCanvas Is Nothing Then
      objCanvas.MouseMove(picPic, e, coor, info)
    End If
  End Sub

  ''' <summary>
  ''' bCall decides whether the canvas sees this mouse-up. A right click in add mode on a non-point
  ''' table opens the add menu. In an edit mode with an object being edited it opens the edit menu.
  ''' In info mode it rebuilds and maybe shows the info menu. Every other click reaches
  ''' objCanvas.MouseUp.
  ''' </summary>
  Private Sub picPic_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picPic.MouseUp
    If Not objCanvas Is Nothing Then
      ' Each branch that takes over the right click clears this flag, so the canvas does not also
      ' handle the same click.
      Dim bCall As Boolean = True
      If e.Button = MouseButtons.Right Then
        If objCanvas.WorkingMode = sellaTia.TypeLib.enumWorkingMode.wmAdd Then
          If toolTable.SelectedIndex > -1 Then
            ' localListOfToolTables maps a toolTable combo index to the key of the table in
            ' objTables.
            With objTables.Item(localListOfToolTables.Item(toolTable.SelectedIndex))
              ' When the table holds points, bCall stays True, so the right click reaches the
              ' canvas as an ordinary click.
              If Not .FeatureType = enumFeatureType.Point Then              'for points - add point by simple click
                ctxMenuAdd.Show(picPic, e.Location)
                bCall = False
              End If
            End With
          End If
        ElseIf toolTable.SelectedIndex > -1 AndAlso _
          (objCanvas.WorkingMode = sellaTia.TypeLib.enumWorkingMode.wmEdit OrElse _
          objCanvas.WorkingMode = sellaTia.TypeLib.enumWorkingMode.wmEditReshape OrElse _
          objCanvas.WorkingMode = sellaTia.TypeLib.enumWorkingMode.wmEditLengthChange) Then
          ' If nothing is being edited, no menu opens and the right click falls through to the
          ' canvas MouseUp below.
          If objCanvas.IsEdited Then
            ' The insert-point and delete-point items run later, after the mouse has moved to the
            ' menu, so they need this saved right-click position.
            mMouseUpButtonRightPoint = e.Location
            ' Reverse is offered only for Edge features and is hidden for every other feature
            ' type.
            ctxMenuEditReverse.Visible = (objTables.Item(localListOfToolTables.Item(toolTable.SelectedIndex)).FeatureType = enumFeatureType.Edge)
            ctxMenuEdit.Show(picPic, e.Location)
            bCall = False
          End If
        ElseIf objCanvas.WorkingMode = enumWorkingMode.wmInfo Then
          'remove items added to the menu before
          If ctxMenuInfo.Items.Count > 1 Then
            ' Items are gathered first and removed in a second loop, because removing from
            ' ctxMenuInfo.Items inside the For Each over that same collection would break the
            ' enumeration.
            Dim lstToRemove As List(Of ToolStripMenuItem) = Nothing
            ' Every item loses its sub-items, and every item except ctxMenuInfoShowDialogue is
            ' removed. This returns the menu to its single fixed entry before plugins add items
            ' again.
            For Each itm As ToolStripMenuItem In ctxMenuInfo.Items
              If itm.DropDownItems.Count > 0 Then itm.DropDownItems.Clear()
              If Not itm.Equals(ctxMenuInfoShowDialogue) Then
                If lstToRemove Is Nothing Then lstToRemove = New List(Of ToolStripMenuItem)
                lstToRemove.Add(itm)
              End If
            Next
            If lstToRemove IsNot Nothing AndAlso lstToRemove.Count > 0 Then
              For i As Integer = 0 To lstToRemove.Count - 1
                ctxMenuInfo.Items.Remove(lstToRemove(i))
              Next
            End If
          End If

          ' The canvas supplies the feature the info click landed on; with no feature, no menu is
          ' shown.
          Dim efeature As IFeature = objCanvas.GetJustEditedObject
          If Not efeature Is Nothing Then
            If IsSystemFeatureTable(efeature.Parent.Name) Then
              'find if feature can be edited in dialogue in plugin
              Dim bFeatureShowDialogue As Boolean = CanBeEditedByDialogueInPlugin(efeature)

              'test if registered plugins want to update right mouse menu - plugin must return true if item was added
              Dim bUpdateByPlugin As Boolean = False
              ' Every plugin is asked, and the loop does not stop at the first True, so several
              ' plugins can each add items. A plugin's True marks the menu as worth showing.
              If ListOfPlugins.Count > 0 Then
                For i As Integer = 0 To ListOfPlugins.Count - 1
                  If ListOfPlugins(i).RunFunction("UpdateContextMenu_PlanForm_InfoMode", New Object() {efeature, ctxMenuInfo}) Then
                    bUpdateByPlugin = True
                  End If
                Next
              End If

              ' The menu opens only when it has something to offer. If only plugins added items,
              ' the dialogue entry is hidden but the plugin items stay.
              If bFeatureShowDialogue Or bUpdateByPlugin Then
                ctxMenuInfoShowDialogue.Visible = bFeatureShowDialogue
                If bFeatureShowDialogue Then
                  ' The Tag is set only when the entry is visible. ctxMenuInfoShowDialogue_Click
                  ' reads the feature back from it.
                  ctxMenuInfoShowDialogue.Tag = efeature
                End If
                ctxMenuInfo.Show(picPic, e.Location)
              End If
            End If
          End If
          ' In info mode a right click never reaches the canvas MouseUp, even when no menu was
          ' shown.
          bCall = False
        End If
      End If

      ' Left and middle clicks, and right clicks no branch took over, are handled by the canvas,
      ' and then the scale status is refreshed.
      If bCall Then
        objCanvas.MouseUp(picPic, e, info)
        SetScaleStatus()
      End If
    End If
  End Sub

  Private Sub picPic_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseWheel
    If Not objCanvas Is Nothing Then
      ' The wheel delta and the cursor position go to the canvas, and the scale label is refreshed
      ' afterwards.
      objCanvas.MouseWheel(picPic, e.Delta, e.X, e.Y)
      SetScaleStatus()
    End If
  End Sub

  Private Sub picPic_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picPic.Paint
    If Not objCanvas Is Nothing Then
      ' With no canvas the picture box paints nothing of the plan.
      objCanvas.Paint(sender, e)
    End If
  End Sub

  ''' <summary>
  ''' Stretches the info label over the status strip width left over by the scale and coordinate
  ''' items, minus 20 pixels. Example: strip 800, scale 100, coor 150 gives info 530. The method has
  ''' no Handles clause, so it runs only when attached with AddHandler.
  ''' </summary>
  Private Sub coor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    info.Width = stsStatus.Width - scalefactor.Width - coor.Width - 20
  End Sub

  Private Sub scalefactor_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles scalefactor.Click

    Try
      Dim iScale As Integer = 0
      ' The first two characters of the scale label are skipped before parsing. Example: "1:500"
      ' gives 500. Unparsable text gives 0, and text shorter than two characters throws into the
      ' Catch.
      If Not Int32.TryParse(scalefactor.Text.Substring(2), iScale) Then iScale = 0
      Dim sResult As String = InputBox(UpdateLanguageOfItem("unEdFrmPlan.set_scale_value"), _
                                       UpdateLanguageOfItem("unEdFrmPlan.scale_setting"), iScale.ToString)
      ' InputBox returns an empty string on Cancel, so nothing changes then.
      If sResult.Length > 0 Then
        If Int32.TryParse(sResult, iScale) Then
          ' Dividing by 10.0 gives a Double, which goes back into an Integer with
          ' round-half-to-even. Example: 500 gives 50, 15 gives 2, 5 gives 0.5 and rounds to 0.
          iScale = iScale / 10.0
          ' Results of 0 or less are ignored, so entries from 5 down, and every negative entry,
          ' leave the scale as it is.
          If iScale > 0 Then
            PublicRedrawAll(iScale, Nothing)
          End If
        End If
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:scalefactor_Click", ex, "", "unEd")
    End Try

  End Sub

  Private Sub epsg_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles epsg.Click
    ' Needs a named plan that is present in objPlans; otherwise the click does nothing.
    If Me.mPlanName.Length > 0 Then
      If objPlans.ContainsKey(Me.mPlanName) Then
        Dim frm As New unEdFrmList
        frm.Text = UpdateLanguageOfItem("unEdFrmCoorTransform.rgCoordsTransform.Text")
        ' The dialog lists osrEPSGNames. The selected row index is then used in osrEPSGCodes, so
        ' the two lists must stay aligned by index.
        frm.ListReferencedList(osrEPSGNames)
        frm.ShowDialog()
        If (frm.DialogResult = DialogResult.OK) Then
          If frm.lstList.SelectedIndex > -1 Then
            objPlans(mPlanName).EPSG = osrEPSGCodes(frm.lstList.SelectedIndex)
            ' The transformation from EPSG 4326 to the plan's new code is set before the redraw,
            ' so the redraw already uses it.
            unEdGDALGeom.SetCoordinateTransformation(4326, objPlans(mPlanName).EPSG)
            epsg.Text = String.Format("epsg: {0}", objPlans(mPlanName).EPSG)
            PublicRedrawAll(0, Nothing)
          End If
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is closed and
        ' disposed explicitly.
        frm.Close()
        frm.Dispose()
      End If
    End If
  End Sub

  ''' <summary>
  ''' The canvas's table list argument is not used; the form rebuilds its own table list.
  ''' </summary>
  Private Sub objCanvas_RefreshListOfTables(ByVal cnv_listTableNames As System.Collections.Generic.List(Of unEdDeclare.structCanvasTable)) Handles objCanvas.RefreshListOfTables
    Me.TableListRefresh()
  End Sub

  ''' <summary>
  ''' The canvas can request a mode change; routing it through SetWorkingMode keeps the form's
  ''' toolbar state in step.
  ''' </summary>
  Private Sub objCanvas_ReSetWorkingMode(ByVal working_mode As sellaTia.TypeLib.enumWorkingMode) Handles objCanvas.ReSetWorkingMode
    Me.SetWorkingMode(working_mode)
  End Sub

  ''' <summary>
  ''' Inserts the object built in add mode. The redraw then goes through the main MDI form's
  ''' PublicRedrawAll, not this form's.
  ''' </summary>
  Private Sub ctxMenuAddInsert_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ctxMenuAddInsert.Click
    Try
      If Not objCanvas Is Nothing Then
        objCanvas.AddInsert()
        Me.RefreshWorkingModeActions(True)
        CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:ctxMenuAddInsert_Click", ex, "", "unEd")
    End Try
  End Sub

  ''' <summary>
  ''' Cancels the object being added and redraws only this form.
  ''' </summary>
  Private Sub ctxMenuAddStorno_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ctxMenuAddStorno.Click
    Try
      If Not objCanvas Is Nothing Then
        objCanvas.AddStorno(picPic, True)
        Me.RefreshWorkingModeActions(True)
        PublicRedrawAll(0, Nothing)
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:ctxMenuAddStorno_Click", ex, "", "unEd")
    End Try
  End Sub

  ''' <summary>
  ''' Saves the current edit, refreshes the mode actions and redraws through the MDI form, like the
  ''' insert item.
  ''' </summary>
  Private Sub ctxMenuEditSave_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ctxMenuEditSave.Click
    Try
      If Not objCanvas Is Nothing Then
        objCanvas.EditSave()
        Me.RefreshWorkingModeActions(True)
        CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:ctxMenuEditSave_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub ctxMenuEditInsertPoint_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ctxMenuEditInsertPoint.Click
    Try
      If Not objCanvas Is Nothing Then
        ' Uses the position saved on the right mouse-up, not the current cursor position.
        objCanvas.EditInsertPoint(picPic, mMouseUpButtonRightPoint)
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:ctxMenuEditInsertPoint_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub ctxMenuEditDeletePoint_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ctxMenuEditDeletePoint.Click
    Try
      If Not objCanvas Is Nothing Then
        ' Deletes the vertex found from the saved right-click position.
        objCanvas.EditDeletePoint(picPic, mMouseUpButtonRightPoint)
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:ctxMenuEditDeletePoint_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub ctxMenuEditReverse_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ctxMenuEditReverse.Click
    Try
      If Not objCanvas Is Nothing Then
        ' Reverses the direction of the edited object; the menu item is visible only for Edge
        ' features.
        objCanvas.EditReverse()
        Me.RefreshWorkingModeActions(True)
        CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:ctxMenuEditReverse_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub ctxMenuEditSetLength_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ctxMenuEditSetLength.Click
    Try
      If Not objCanvas Is Nothing Then
        ' Sets the edited object's length on the canvas, then refreshes the mode actions and
        ' redraws through the MDI form.
        objCanvas.EditSetLength()
        Me.RefreshWorkingModeActions(True)
        CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:ctxMenuEditSetLength_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub ctxMenuInfoShowDialogue_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ctxMenuInfoShowDialogue.Click
    ' The feature comes from the Tag set on the info right-click. Plugins are tried in order until
    ' one returns True. They receive the table name and the feature's sellaTiaID. This handler has
    ' no Try block.
    Dim efeature As IFeature = CType(sender, ToolStripMenuItem).Tag
    If Not efeature Is Nothing Then
      If ListOfPlugins.Count > 0 Then
        For i As Integer = 0 To ListOfPlugins.Count - 1
          If ListOfPlugins(i).RunFunction("EditByDialogue", New Object() {efeature.Parent.Name, efeature.sellaTiaID}) Then
            Exit For
          End If
        Next
      End If
    End If
  End Sub

#End Region


#Region "ITEM CLICKS"

  ''' <summary>
  ''' Each of these toolbar handlers only switches the working mode; the canvas then reads later
  ''' mouse input in that mode.
  ''' </summary>
  Private Sub toolInfoEdit_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolInfoEdit.Click
    Try
      Me.SetWorkingMode(enumWorkingMode.wmInfo)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolInfoEdit_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolInfoMeasure_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolInfoMeasure.Click
    Try
      Me.SetWorkingMode(enumWorkingMode.InfoMeasure)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolInfoMeasure_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolZoomIn_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolZoomIn.Click
    Try
      Me.SetWorkingMode(enumWorkingMode.ZoomIn)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolZoomIn_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolZoomOut_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolZoomOut.Click
    Try
      Me.SetWorkingMode(enumWorkingMode.wmZoomOut)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolZoomOut_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolZoomAll_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolZoomAll.Click
    Try
      ' Zoom-all and zoom-selected act at once through the form's public zoom methods, without
      ' changing the working mode.
      Me.PublicZoomAll()
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolZoomAll_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolZoomSelected_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolZoomSelected.Click
    Try
      Me.PublicZoomSelected()
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolZoomSelected_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSelectionByMouse_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSelectionByMouse.Click
    Try
      SetWorkingMode(enumWorkingMode.wmSelect)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSelectionByMouse_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSelectionByPolygon_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSelectionByPolygon.Click
    Try
      SetWorkingMode(enumWorkingMode.SelectFeatureByPolygon)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSelectionByPolygon_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSelectionBetween_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSelectionBetween.Click
    Try
      SetWorkingMode(enumWorkingMode.wmSelectBetween)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSelectionBetween_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSelectionTreeUp_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSelectionTreeUp.Click
    Try
      SetWorkingMode(enumWorkingMode.wmSelectTreeUp)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSelectionTreeUp_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSelectionTreeDown_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSelectionTreeDown.Click
    Try
      SetWorkingMode(enumWorkingMode.wmSelectTreeDown)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSelectionTreeDown_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSelectionMove_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSelectionMove.Click
    Try
      SetWorkingMode(enumWorkingMode.SelectFeatureMove)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSelectionMove_Click", ex, "", "unEd")
    End Try
  End Sub

  ''' <summary>
  ''' Collects the selected features of each shown table, keyed by table name, and opens the copy
  ''' dialog when there is at least one. After the dialog, the plan is redrawn.
  ''' </summary>
  Private Sub toolSelectionCopy_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSelectionCopy.Click
    Dim dict As Dictionary(Of String, List(Of IFeature)) = Nothing
    Try
      If objTables.Count > 0 AndAlso listTableNames.Count > 0 Then
        dict = Nothing
        Dim lst As List(Of IFeature) = Nothing
        Dim tbl As clsFeatureTable = Nothing
        ' Tables are visited in listTableNames order. A hidden table is skipped even if it has
        ' selected features.
        For Each row As structCanvasTable In listTableNames
          If objTables.ContainsKey(row.Name) Then
            tbl = objTables(row.Name)
            If row.Show Then
              lst = tbl.GetSelectedFeatures
              If lst IsNot Nothing AndAlso lst.Count > 0 Then
                If dict Is Nothing Then dict = New Dictionary(Of String, List(Of IFeature))
                ' A table name listed twice would make Add throw; the Catch then logs it and the
                ' dialog is not opened.
                dict.Add(tbl.Name, lst)
              End If
            End If
          End If
        Next

        If dict IsNot Nothing AndAlso dict.Count > 0 Then
          Dim frmTableCopy As New unEdFrmTableCopy
          frmTableCopy.DictionaryOfSelected = dict
          frmTableCopy.ShowDialog(Me)
          Me.PublicRedrawAll(0, Nothing)
        End If
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSelectionCopy_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSelectionClear_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSelectionClear.Click
    Try
      ' There is no Nothing check here; without a canvas the resulting exception is logged.
      objCanvas.ClearSelection()
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSelectionClear_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSnapPoint_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSnapPoint.Click
    Try
      ' The button's checked state is flipped here and then copied to the canvas, so the button
      ' holds the setting even while there is no canvas.
      toolSnapPoint.Checked = Not toolSnapPoint.Checked
      If Not IsNothing(objCanvas) Then
        objCanvas.SnapModePoint = toolSnapPoint.Checked
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSnapPoint_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSnapLine_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSnapLine.Click
    Try
      toolSnapLine.Checked = Not toolSnapLine.Checked
      ' Perpendicular snapping depends on line snapping. Turning line snapping off also clears and
      ' disables the perpendicular button, and clears the setting on the canvas.
      If Not toolSnapLine.Checked Then toolSnapPerpendicular.Checked = False
      toolSnapPerpendicular.Enabled = toolSnapLine.Checked
      If Not IsNothing(objCanvas) Then
        objCanvas.SnapModeLine = toolSnapLine.Checked
        If Not toolSnapLine.Checked Then
          objCanvas.SnapModePerpendicular = False
        End If
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSnapLine_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSnapPerpendicular_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolSnapPerpendicular.Click
    Try
      toolSnapPerpendicular.Checked = Not toolSnapPerpendicular.Checked
      If Not IsNothing(objCanvas) Then
        objCanvas.SnapModePerpendicular = toolSnapPerpendicular.Checked
      End If
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolSnapPerpendicular_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolAdd_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolAdd.Click
    Try
      ' The mode is set before AddNew, so the canvas is already in add mode when the new object
      ' starts.
      SetWorkingMode(enumWorkingMode.wmAdd)
      objCanvas.AddNew(picPic)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolAdd_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolAddPoint_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolAddPoint.Click
    Try
      ' Only marks the button; unlike the other shape buttons, it sends no object type to the
      ' canvas.
      toolAddPoint.Checked = True
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolAddPoint_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolAddLine_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolAddLine.Click
    Try
      ' Line and spline are exclusive: checking one clears the other, and the canvas gets the
      ' matching graphic object type.
      toolAddLine.Checked = True
      toolAddSpline.Checked = False
      objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.UsekObjekt)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolAddLine_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolAddSpline_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolAddSpline.Click
    Try
      toolAddSpline.Checked = True
      toolAddLine.Checked = False
      objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.GRIP)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolAddSpline_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolAddPolygon_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolAddPolygon.Click
    Try
      ' Polygon, circle and rectangle form one exclusive group, with one graphic object type each.
      toolAddPolygon.Checked = True
      toolAddCircle.Checked = False
      toolAddRectangle.Checked = False
      objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.enumPolygon)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolAddPolygon_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolAddCircle_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolAddCircle.Click
    Try
      toolAddCircle.Checked = True
      toolAddPolygon.Checked = False
      toolAddRectangle.Checked = False
      objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.ELLIPSE)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolAddCircle_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolAddRectangle_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolAddRectangle.Click
    Try
      toolAddRectangle.Checked = True
      toolAddPolygon.Checked = False
      toolAddCircle.Checked = False
      objCanvas.AddNewCorrectGraphicObjectType(enumGraphicObjectType.BOX)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolAddRectangle_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolDelete_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolDelete.Click
    Try
      ' After switching to delete mode, the same AddStorno call the add menu's Storno item uses is
      ' made on the canvas.
      SetWorkingMode(enumWorkingMode.unEdDeleteMode)
      objCanvas.AddStorno(picPic, True)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolDelete_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles toolTable.SelectedIndexChanged
    Try
      SetEnabledEditingFunctions()
      ' -999999 serves here as the no-subtype value.
      Dim ID_subtype As Integer = -999999
      ' A subtype ID left in toolTable.Tag is used once to preset the subtype combo, then the Tag
      ' is cleared so a later table change does not reuse it.
      If toolTable.Tag IsNot Nothing Then
        If Not Integer.TryParse(toolTable.Tag.ToString, ID_subtype) Then ID_subtype = -999999
        toolTable.Tag = Nothing
      End If
      FillToolSubTypeCombo(ID_subtype)
      ' The subtype actually passed on is whatever the refilled combo now shows, or -999999 when
      ' it shows nothing.
      If toolSubType.SelectedIndex > -1 Then
        ID_subtype = Me.localListOfToolSubTypes.Item(toolSubType.SelectedIndex)
      Else
        ID_subtype = -999999
      End If
      ' The canvas is told which table and subtype new objects belong to. With no table selected,
      ' Item(-1) throws and the Catch logs it.
      objCanvas.SetEdited(Me.localListOfToolTables.Item(toolTable.SelectedIndex), ID_subtype, -1)
      Me.RefreshWorkingModeActions(False)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolTable_SelectedIndexChanged", ex, "", "unEd")
    End Try
  End Sub

  Private Sub toolSubType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles toolSubType.SelectedIndexChanged
    ' Same subtype lookup as in the table handler, but with no Try block and with True passed to
    ' RefreshWorkingModeActions.
    Dim ID_subtype As Integer = -999999
    If toolSubType.SelectedIndex > -1 Then
      ID_subtype = Me.localListOfToolSubTypes.Item(toolSubType.SelectedIndex)
    Else
      ID_subtype = -999999
    End If
    objCanvas.SetEdited(Me.localListOfToolTables.Item(toolTable.SelectedIndex), ID_subtype, -1)
    Me.RefreshWorkingModeActions(True)
  End Sub

  Private Sub toolEdit_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles toolEdit.Click
    Try
      ' Switches to edit mode, then makes the same AddStorno call on the canvas as the delete
      ' button.
      SetWorkingMode(enumWorkingMode.wmEdit)
      objCanvas.AddStorno(picPic, True)
    Catch ex As Exception
      GlobalWriteError("unEdFrmPlan:toolEdit_Click", ex, "", "unEd")
    End Try
  End Sub

#End Region

End Class
