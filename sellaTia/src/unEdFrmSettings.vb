''' <summary>
''' A settings dialog that edits private working copies of the global selection and connection pens
''' and brushes, and shows the global flags and numeric values in its controls, then writes them
''' back when Apply is pressed. On Load the form text is localized and PrepareDialogueForDisplaying
''' fills the page list, copies each global pen or brush into a new working object, loads the check
''' boxes and numeric boxes, and lists the model names. The style buttons open unEdFrmStyle on a
''' working copy and keep the result only on OK, and the Paint handlers draw previews from those
''' copies. Apply copies everything back into the globals and asks an owning unEdMDIForm to redraw;
''' Cancel closes without copying. The page list decides which panel DisapearAllPanels moves into
''' the content area.
''' </summary>
Public Class unEdFrmSettings
    Private hlp As HelpProvider
    ''' <summary>
    ''' These four constants define the content rectangle on the right of the page list, where the
    ''' active panel is placed and which lblTitle lines up with.
    ''' </summary>
    Const GB_X As Integer = 165
    Const GB_Y As Integer = 37
    Const GB_WIDTH As Integer = 375
    Const GB_HEIGHT As Integer = 326

    ''' <summary>
    ''' Working copies are created fresh from the globals on each Load, so the style buttons change
    ''' only these until cmdApply copies them back.
    ''' </summary>
    Private _mSelectedObjectPen As sellaTia.TypeLib.IPen
    Private _mSelectedObjectBrush As sellaTia.TypeLib.IBrush
    Private _mJustEditedObjectPen As sellaTia.TypeLib.IPen
    Private _mJustEditedObjectBrush As sellaTia.TypeLib.IBrush
    Private _mRegionToConnectionPen As sellaTia.TypeLib.IPen
    Private _mPointToConnectionPen As sellaTia.TypeLib.IPen


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    Private Sub unEdFrmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The form is localized before the list items are cleared and refilled, so the page names
        ' come from UpdateLanguageOfItem.
        UpdateLanguageOfForm(Me, True)
        PrepareDialogueForDisplaying()
    End Sub
    Private Sub unEdFrmSettings_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        lbList.SelectedIndex = 0
        ' The enum value is used directly as a combo index, which matches only while
        ' enumModelType's values run 0, 1, 2 and so on in the order the list is filled.
        cbProjectInfoModel.SelectedIndex = ProjectInfo.Model
    End Sub
    
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        ' Copy fills the existing global objects rather than replacing them, so code that already
        ' holds those objects sees the new values.
        SelectedObjectPen.Copy(_mSelectedObjectPen)
        SelectedObjectBrush.Copy(_mSelectedObjectBrush)
        JustEditedObjectPen.Copy(_mJustEditedObjectPen)
        JustEditedObjectBrush.Copy(_mJustEditedObjectBrush)
        RegionToConnectionPen.Copy(_mRegionToConnectionPen)
        PointToConnectionPen.Copy(_mPointToConnectionPen)
        bEditSystemFeaturesOnly = cbEditSystemFeaturesOnly.Checked
        bShowRegionToConnection = cbShowRegionToConnection.Checked
        bShowPointToConnection = cbShowPointToConnection.Checked
        bMouseUpShiftKeyShowProperties = cbMouseUpShiftKeyShowProperties.Checked
        bUsePolylineEditor = cbUsePolylineEditor.Checked
        bDrawLegendOfThematicMaps = cbDrawLegendOfThematicMaps.Checked
        ' Convert.ToByte rounds the decimal to a whole number; the numeric box range decides what
        ' can reach it.
        TransparentAlphaValue = Convert.ToByte(nudTransparentAlphaValue.Value)
        DirectionArrowHeight = Convert.ToSingle(nudDirectionArrowHeight.Value)
        GeocodingSnapTolerance = Convert.ToSingle(nudGeocodingSnapTolerance.Value)
        ' The combo index becomes the enum value again, under the same consecutive-values rule as
        ' on Shown.
        ProjectInfo.Model = CType(cbProjectInfoModel.SelectedIndex, enumModelType)
        ' Apply leaves the dialog open, so it can be pressed again; the redraw happens only when
        ' the owner is the MDI form.
        If Not TypeOf (Me.Owner) Is unEdMDIForm Then Exit Sub
        CType(Me.Owner, unEdMDIForm).PublicRedrawAll(0, Nothing)
    End Sub
     
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Nothing is copied here, so only changes from an earlier Apply remain in the globals.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close() 'unload the form
    End Sub

    Private Sub lbList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbList.SelectedIndexChanged
        ' SelectedIndex is -1 when nothing is selected, for example right after Items.Clear.
        If lbList.SelectedIndex > -1 Then
            lblTitle.Text = lbList.Items(lbList.SelectedIndex).ToString
            ' The cases follow the order in which PrepareDialogueForDisplaying adds the items, so
            ' a new page needs both a new item and a new case.
            Select Case lbList.SelectedIndex
                Case 0
                    DisapearAllPanels(pBasicObjectStyle)
                    pbSelectedObject.Refresh()
                    pbJustEditedObject.Refresh()
                    pbRegionToConnectionPen.Refresh()
                Case 1
                    DisapearAllPanels(pShowHide)
                Case 2
                    DisapearAllPanels(pMiscellaneous)
            End Select
        Else
            lblTitle.Text = String.Empty
        End If
    End Sub


    Private Sub lbList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lbList.DrawItem

        ' Index is -1 when the list has no items, and there is nothing to draw.
        If e.Index < 0 Then Exit Sub

        ' Draw the background and focus rectangle.
        e.DrawBackground()
        If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            e.DrawFocusRectangle()
        End If

        ' Draw the item's background color.
        Dim rect = CType(e.Bounds, RectangleF)
        ' Shrinking by one pixel on each side keeps the row colour inside the focus rectangle just
        ' drawn.
        rect.Inflate(-1, -1)
        ' Rows alternate: even indexes are light gray and odd ones white, so items 0 and 2 are
        ' gray and item 1 is white.
        If e.Index Mod 2 <> 0 Then
            e.Graphics.FillRectangle(Brushes.White, rect)
        Else
            e.Graphics.FillRectangle(Brushes.LightGray, rect)
        End If

        ' Draw the item text.
        Dim txt As String
        txt = lbList.Items(e.Index).ToString
        If txt.Length > 0 Then
            ' The text box is inset by 5 on the left and right, 2 at the top and 5 at the bottom;
            ' bounds 0,0 to 150,20 give 5,2 to 145,15.
            rect = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, _
                e.Bounds.Right - 5, e.Bounds.Bottom - 5)
            ' Using disposes the StringFormat after the draw; the text is centred both ways and
            ' cut with an ellipsis when too long.
            Using string_format As New StringFormat
                string_format.Alignment = StringAlignment.Center
                string_format.LineAlignment = StringAlignment.Center
                string_format.Trimming = StringTrimming.EllipsisCharacter
                e.Graphics.DrawString(txt, Font, Brushes.Black, rect, string_format)
            End Using
        End If
    End Sub

#Region "paints"
    Private Sub pbSelectedObjectPen_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbSelectedObject.Paint
        With pbSelectedObject
            e.Graphics.Clear(Color.White)
            ' The sample starts at 10,10 and is 25 smaller than the box, leaving 15 pixels on the
            ' right and bottom; a 100 by 60 box gives a 75 by 35 rectangle.
            e.Graphics.FillRectangle(_mSelectedObjectBrush.GetBrush, 10, 10, .Width - 25, .Height - 25)
            e.Graphics.DrawRectangle(_mSelectedObjectPen.GetPen, 10, 10, .Width - 25, .Height - 25)
        End With
    End Sub

    Private Sub pbJustEditedObject_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbJustEditedObject.Paint
        With pbJustEditedObject
            e.Graphics.Clear(Color.White)
            e.Graphics.FillRectangle(_mJustEditedObjectBrush.GetBrush, 10, 10, .Width - 25, .Height - 25)
            e.Graphics.DrawRectangle(_mJustEditedObjectPen.GetPen, 10, 10, .Width - 25, .Height - 25)
        End With
    End Sub

    Private Sub pbRegionToConnectionPen_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbRegionToConnectionPen.Paint
        With pbRegionToConnectionPen
            e.Graphics.Clear(Color.White)
            ' The inner span, less 10 on each side, is split into thirds for a three-segment
            ' zigzag; Width 200 gives 60, so the x points are 10, 70, 130 and 190. The last
            ' segment always ends at Width minus 10, which takes up any rounding from CInt.
            Dim width As Integer = CInt((.Width - 20) / 3)
            e.Graphics.DrawLine(_mRegionToConnectionPen.GetPen, 10, 10, 10 + width, .Height - 10) 'to connection
            e.Graphics.DrawLine(_mRegionToConnectionPen.GetPen, 10 + width, .Height - 10, 10 + 2 * width, 10) 'from connection
            e.Graphics.DrawLine(_mRegionToConnectionPen.GetPen, 10 + 2 * width, 10, .Width - 10, .Height - 10) 'from connection
        End With
    End Sub

    Private Sub pbPointToConnectionPen_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbPointToConnectionPen.Paint
        With pbPointToConnectionPen
            e.Graphics.Clear(Color.White)
            ' Draws the same three-segment zigzag as the region preview, using the point
            ' connection pen.
            Dim width As Integer = CInt((.Width - 20) / 3)
            e.Graphics.DrawLine(_mPointToConnectionPen.GetPen, 10, 10, 10 + width, .Height - 10) 'to connection
            e.Graphics.DrawLine(_mPointToConnectionPen.GetPen, 10 + width, .Height - 10, 10 + 2 * width, 10) 'from connection
            e.Graphics.DrawLine(_mPointToConnectionPen.GetPen, 10 + 2 * width, 10, .Width - 10, .Height - 10) 'from connection
        End With
    End Sub
#End Region

#Region "layout buttons"
    Private Sub bSelectedObject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bSelectedObject.Click
        ' A new region style is loaded with the working pen and brush and edited in unEdFrmStyle,
        ' owned by the first open form. On OK the working fields take whatever pen and brush the
        ' dialog's style then holds; otherwise they stay as they were.
        Dim oStyle As New unEdFrmStyle
        oStyle.TableName = [String].Empty
        oStyle.FeatureIndex = -1
        Dim style As sellaTia.TypeLib.IGraphicObjectStyle = unEdGraphicObject.CreateNewGraphicObjectStyle(sellaTia.TypeLib.enumFeatureType.Region)
        CType(style, sellaTia.TypeLib.IGraphicObjectRegionStyle).Pen = _mSelectedObjectPen
        CType(style, sellaTia.TypeLib.IGraphicObjectRegionStyle).Brush = _mSelectedObjectBrush
        oStyle.GraphicObjectStyle = style
        If oStyle.ShowDialog(My.Application.OpenForms(0)) = Windows.Forms.DialogResult.OK Then
            _mSelectedObjectPen = CType(oStyle.GraphicObjectStyle, sellaTia.TypeLib.IGraphicObjectRegionStyle).Pen
            _mSelectedObjectBrush = CType(oStyle.GraphicObjectStyle, sellaTia.TypeLib.IGraphicObjectRegionStyle).Brush
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        oStyle.Dispose()
        ' The preview is repainted whatever the dialog result.
        pbSelectedObject.Refresh()
    End Sub

    Private Sub bJustEditedObject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bJustEditedObject.Click
        Dim oStyle As New unEdFrmStyle
        oStyle.TableName = [String].Empty
        oStyle.FeatureIndex = -1
        Dim style As sellaTia.TypeLib.IGraphicObjectStyle = unEdGraphicObject.CreateNewGraphicObjectStyle(sellaTia.TypeLib.enumFeatureType.Region)
        CType(style, sellaTia.TypeLib.IGraphicObjectRegionStyle).Pen = _mJustEditedObjectPen
        CType(style, sellaTia.TypeLib.IGraphicObjectRegionStyle).Brush = _mJustEditedObjectBrush
        oStyle.GraphicObjectStyle = style
        If oStyle.ShowDialog(My.Application.OpenForms(0)) = Windows.Forms.DialogResult.OK Then
            _mJustEditedObjectPen = CType(oStyle.GraphicObjectStyle, sellaTia.TypeLib.IGraphicObjectRegionStyle).Pen
            _mJustEditedObjectBrush = CType(oStyle.GraphicObjectStyle, sellaTia.TypeLib.IGraphicObjectRegionStyle).Brush
        End If
        oStyle.Dispose()
        pbJustEditedObject.Refresh()
    End Sub

    Private Sub bRegionToConnectionPen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bRegionToConnectionPen.Click
        Dim oStyle As New unEdFrmStyle
        oStyle.TableName = [String].Empty
        oStyle.FeatureIndex = -1
        ' Connection lines use an edge style, which carries a pen only, so there is no brush to
        ' exchange.
        Dim style As sellaTia.TypeLib.IGraphicObjectStyle = unEdGraphicObject.CreateNewGraphicObjectStyle(sellaTia.TypeLib.enumFeatureType.Edge)
        CType(style, sellaTia.TypeLib.IGraphicObjectEdgeStyle).Pen = _mRegionToConnectionPen
        oStyle.GraphicObjectStyle = style
        If oStyle.ShowDialog(My.Application.OpenForms(0)) = Windows.Forms.DialogResult.OK Then
            _mRegionToConnectionPen = CType(oStyle.GraphicObjectStyle, sellaTia.TypeLib.IGraphicObjectEdgeStyle).Pen
        End If
        oStyle.Dispose()
        pbRegionToConnectionPen.Refresh()
    End Sub

    Private Sub bPointToConnectionPen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPointToConnectionPen.Click
        Dim oStyle As New unEdFrmStyle
        oStyle.TableName = [String].Empty
        oStyle.FeatureIndex = -1
        ' Works the same way as the region-to-connection button, but with the point connection
        ' pen.
        Dim style As sellaTia.TypeLib.IGraphicObjectStyle = unEdGraphicObject.CreateNewGraphicObjectStyle(sellaTia.TypeLib.enumFeatureType.Edge)
        CType(style, sellaTia.TypeLib.IGraphicObjectEdgeStyle).Pen = _mPointToConnectionPen
        oStyle.GraphicObjectStyle = style
        If oStyle.ShowDialog(My.Application.OpenForms(0)) = Windows.Forms.DialogResult.OK Then
            _mPointToConnectionPen = CType(oStyle.GraphicObjectStyle, sellaTia.TypeLib.IGraphicObjectEdgeStyle).Pen
        End If
        oStyle.Dispose()
        pbPointToConnectionPen.Refresh()
    End Sub
#End Region

    ''' <summary>
    ''' Sets the size, fills the lists and loads every control from the globals; it runs on each
    ''' Load, so reopening the form discards edits that were not applied.
    ''' </summary>
    Private Sub PrepareDialogueForDisplaying()

        'Set dimensions and locations
        Width = 565
        Height = 465

        ' The title is aligned with the content column, so it sits above whichever panel is
        ' active.
        lblTitle.Left = GB_X
        lblTitle.Width = GB_WIDTH

        With lbList.Items
            .Clear()
            .Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmSettings.internal_graphic"))
            .Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmSettings.show_hide"))
            .Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmSettings.various"))
        End With
        ' Selecting the first page raises SelectedIndexChanged, which moves the basic style panel
        ' into place.
        lbList.SelectedIndex = 0

        _mSelectedObjectPen = New sellaTia.Style.clsPen
        _mSelectedObjectPen.Copy(SelectedObjectPen)
        _mSelectedObjectBrush = New sellaTia.Style.clsBrush
        _mSelectedObjectBrush.Copy(SelectedObjectBrush)

        _mJustEditedObjectPen = New sellaTia.Style.clsPen
        _mJustEditedObjectPen.Copy(JustEditedObjectPen)
        _mJustEditedObjectBrush = New sellaTia.Style.clsBrush
        _mJustEditedObjectBrush.Copy(JustEditedObjectBrush)

        _mRegionToConnectionPen = New sellaTia.Style.clsPen
        _mRegionToConnectionPen.Copy(RegionToConnectionPen)

        _mPointToConnectionPen = New sellaTia.Style.clsPen
        _mPointToConnectionPen.Copy(PointToConnectionPen)

        cbEditSystemFeaturesOnly.Checked = bEditSystemFeaturesOnly
        cbShowRegionToConnection.Checked = bShowRegionToConnection
        cbShowPointToConnection.Checked = bShowPointToConnection
        cbMouseUpShiftKeyShowProperties.Checked = bMouseUpShiftKeyShowProperties
        cbUsePolylineEditor.Checked = bUsePolylineEditor
        cbDrawLegendOfThematicMaps.Checked = bDrawLegendOfThematicMaps

        ' NumericUpDown.Value throws when it is set outside Minimum and Maximum, so each value is
        ' clamped first. The clamped value is written to the global at once, before Apply.
        If TransparentAlphaValue < nudTransparentAlphaValue.Minimum Then _
            TransparentAlphaValue = CByte(nudTransparentAlphaValue.Minimum)
        If TransparentAlphaValue > nudTransparentAlphaValue.Maximum Then _
            TransparentAlphaValue = CByte(nudTransparentAlphaValue.Maximum)
        nudTransparentAlphaValue.Value = TransparentAlphaValue

        If DirectionArrowHeight < nudDirectionArrowHeight.Minimum Then _
            DirectionArrowHeight = CSng(nudDirectionArrowHeight.Minimum)
        If DirectionArrowHeight > nudDirectionArrowHeight.Maximum Then _
            DirectionArrowHeight = CSng(nudDirectionArrowHeight.Maximum)
        nudDirectionArrowHeight.Value = CDec(DirectionArrowHeight)

        If GeocodingSnapTolerance < nudGeocodingSnapTolerance.Minimum Then _
            GeocodingSnapTolerance = CSng(nudGeocodingSnapTolerance.Minimum)
        If GeocodingSnapTolerance > nudGeocodingSnapTolerance.Maximum Then _
            GeocodingSnapTolerance = CSng(nudGeocodingSnapTolerance.Maximum)
        nudGeocodingSnapTolerance.Value = CDec(GeocodingSnapTolerance)

        With cbProjectInfoModel.Items
            .Clear()

            ' Names are added in GetValues order, which sorts by value, so item i is the i-th enum
            ' value.
            For Each m As Object In [Enum].GetValues(GetType(enumModelType))
                .Add(m.ToString)
            Next

        End With

        cbProjectInfoModel.SelectedIndex = ProjectInfo.Model

    End Sub

    ''' <summary>
    ''' Moves each direct child Panel of the form past its right edge, Width plus 100, then places
    ''' the given panel in the GB_ content rectangle; passing Nothing leaves every panel hidden.
    ''' </summary>
    Private Sub DisapearAllPanels(ByVal active_panel As Panel)
        For Each pnl As Panel In Me.Controls.OfType(Of Panel)()
            ' The exact type test skips controls that are derived from Panel and moves only plain
            ' panels.
            If pnl.[GetType]() Is GetType(Panel) Then
                pnl.Left = Me.Width + 100
            End If
        Next

        If active_panel IsNot Nothing Then
            active_panel.BorderStyle = BorderStyle.None
            active_panel.Left = GB_X
            active_panel.Top = GB_Y
            active_panel.Width = GB_WIDTH
            active_panel.Height = GB_HEIGHT

            ' Focus goes to the panel just shown.
            active_panel.Focus()
        End If

    End Sub

End Class
