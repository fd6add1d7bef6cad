''' <summary>
''' Třída pro zobrazení a editaci vlastností rastru
''' </summary>
Public Class unEdFrmRaster

    ''' <summary>Název instance rastru</summary>
    Private m_TableName As String = String.Empty

    Private hlp As HelpProvider
    ''' <summary>
    ''' Left edge at which DisapearAllPanels places the group box being shown; every other group box
    ''' is pushed beyond the right edge of the form instead.
    ''' </summary>
    Private Const GB_X As Integer = 168 ' max X groupboxu
    ''' <summary>
    ''' Top edge used together with GB_X for the one visible group box.
    ''' </summary>
    Private Const GB_Y As Integer = 40 ' max Y groupboxu

    ''' <summary>
    ''' InitializeComponent has to run first so that the designer controls exist before the help
    ''' provider attributes are applied to the form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    ''' <summary>
    ''' Název instance rastru
    ''' </summary>
    Public Property TableName() As String
        Get
            Return m_TableName
        End Get
        Set(ByVal Value As String)
            m_TableName = Value
        End Set
    End Property

    Private Sub unEdFrmRaster_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The help keyword comes from the form's Name, so a form named X opens the topic "X.htm".
        hlp.SetHelpKeyword(Me, Me.Name & ".htm")

        ' Translation runs before the group box captions are read below, so the list entries show
        ' the translated captions.
        unEdLanguage.UpdateLanguageOfForm(Me, True)   'nastavení objektu Me pro různé jazykové verze

        ' The items are the enum values themselves, so FillProperty can select one by assigning
        ' RasterDataType to SelectedItem, and UpdateRasterInfo reads it straight back.
        With cbDataType.Items
            .Clear()
            .Add(enumRasterType.Bitmap)
            .Add(enumRasterType.IntegerData)
            .Add(enumRasterType.FloatData)
        End With

        ' popiska barevne tabulky
        With gridColorTable
            .Columns("colValue").HeaderText = unEdLanguage.UpdateLanguageOfItem("unEdFrmRaster.colValue")
            .Columns("colColor").HeaderText = unEdLanguage.UpdateLanguageOfItem("unEdFrmRaster.colColor")
            .Columns("colRGB").HeaderText = unEdLanguage.UpdateLanguageOfItem("unEdFrmRaster.colRGB")
        End With

        ' Each group box caption becomes a list entry and is then blanked, and lblTitle shows the
        ' caption instead. The order of the entries here must match the Select Case in
        ' lbList_SelectedIndexChanged. Setting SelectedIndex to 0 raises that handler, which shows
        ' the raster info panel first.
        Dim od As ListBox.ObjectCollection = lbList.Items
        od.Clear()
        od.Add(grbRasterInfo.Text)
        grbRasterInfo.Text = String.Empty
        od.Add(grbCoordinates.Text)
        grbCoordinates.Text = String.Empty
        od.Add(grbData.Text)
        grbData.Text = String.Empty
        od.Add(grbColor.Text)
        grbColor.Text = String.Empty
        lbList.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The size is reset to 465x465, and the fields are filled only once, after the first display.
    ''' </summary>
    Private Sub unEdFrmRaster_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.Width = 465
        Me.Height = 465
        FillProperty()
    End Sub

    ''' <summary>
    ''' Zmena velikosti formulare
    ''' </summary>
    ''' <param name="sender">System.Object</param>
    ''' <param name="e">System.EventArgs</param>
    Private Sub unEdFrmRaster_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
    End Sub

    ''' <summary>
    ''' Nothing is written back here; only values already applied stay on the raster.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Apply writes data type, corners and colours in that order, redraws the maps and leaves the
    ''' dialog open. Later Cancel does not undo what was applied.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        UpdateRasterInfo()
        UpdateRasterCoordinates()
        UpdateRasterColors()
        ' The redraw goes through the form named unEdMDIForm in OpenForms, so that form must be
        ' open when Apply is pressed.
        CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
    End Sub

    ''' <summary>
    ''' The dialog starts at the current swatch colour, and cancelling leaves the swatch as it was.
    ''' The colour reaches the raster only through UpdateRasterColors on Apply.
    ''' </summary>
    Private Sub picMaxValueColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMaxValueColor.Click
        Dim cd As New ColorDialog
        cd.Color = picMaxValueColor.BackColor
        If cd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            picMaxValueColor.BackColor = cd.Color
        End If
    End Sub

    Private Sub picMinValueColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMinValueColor.Click
        Dim cd As New ColorDialog
        cd.Color = picMinValueColor.BackColor
        If cd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            picMinValueColor.BackColor = cd.Color
        End If
    End Sub

    Private Sub gridColorTable_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridColorTable.CellClick
        ' Row or column index -1 is a header, so only data cells of the colour column open the
        ' picker. On CellClick, CurrentCell is the clicked cell.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso gridColorTable.Columns(e.ColumnIndex).Name.Equals("colColor") Then
            Dim cd As New Windows.Forms.ColorDialog
            cd.Color = gridColorTable.CurrentCell.Style.BackColor
            If cd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                gridColorTable.CurrentCell.Style.BackColor = cd.Color
                ' Moving the current cell to the value column keeps the selection highlight off
                ' the colour cell, so the newly chosen background is visible.
                gridColorTable.CurrentCell = gridColorTable.Item(0, e.RowIndex)
            End If
        End If
    End Sub

    Private Sub lbList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbList.SelectedIndexChanged
        ' An index of -1 means nothing is selected, so only the title is cleared.
        If lbList.SelectedIndex > -1 Then
            lblTitle.Text = lbList.Items(lbList.SelectedIndex).ToString()
            Select Case lbList.SelectedIndex
                Case 0
                    DisapearAllPanels(grbRasterInfo)
                Case 1
                    DisapearAllPanels(grbCoordinates)
                Case 2
                    DisapearAllPanels(grbData)
                Case 3
                    DisapearAllPanels(grbColor)
            End Select
        Else
            lblTitle.Text = String.Empty
        End If
    End Sub

    Private Sub lbList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lbList.DrawItem
        Dim brush As Brush
        Dim text As String
        Dim rect As RectangleF

        ' Index -1 is raised for an empty list, and nothing is drawn for it.
        If e.Index >= 0 Then
            e.DrawBackground()
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                e.DrawFocusRectangle()
            End If
            rect = e.Bounds
            ' Shrinking by one pixel leaves the focus rectangle and the background border visible
            ' around the fill.
            rect.Inflate(-1, -1)
            ' Rows alternate in colour: index 0 is light gray, 1 is white, 2 is light gray, and so
            ' on.
            If e.Index Mod 2 <> 0 Then
                e.Graphics.FillRectangle(Brushes.White, rect)
            Else
                e.Graphics.FillRectangle(Brushes.LightGray, rect)
            End If
            text = lbList.Items(e.Index).ToString()
            If text.Length > 0 Then
                ' The text box is inset 5 px left and right, 2 px at the top and 5 px at the
                ' bottom. The text is centred both ways and cut with an ellipsis when it is too
                ' wide.
                rect = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Bottom - 5)
                brush = Brushes.Black
                Using sf As StringFormat = New StringFormat
                    sf.Alignment = StringAlignment.Center
                    sf.LineAlignment = StringAlignment.Center
                    sf.Trimming = StringTrimming.EllipsisCharacter
                    e.Graphics.DrawString(text, Me.Font, brush, rect, sf)
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Naplneni ciselniku hodnot pro editaci a naplneni popisnych policek hodnotami
    ''' </summary>
    Private Sub FillProperty()
        Try
            ' With an empty TableName every field stays at its designer default. Any exception,
            ' such as a key missing from objRasters, is logged and not rethrown, so the form still
            ' opens, possibly half filled.
            If m_TableName.Length > 0 Then
                txtName.Text = objRasters(m_TableName).Name
                txtSource.Text = objRasters(m_TableName).DataSourceFileName
                txtBitmapInfo.Text = String.Format(unEdLanguage.UpdateLanguageOfItem("unEdFrmRaster.bitmap_info"), objRasters(m_TableName).BitmapWidth, objRasters(m_TableName).BitmapHeight)
                txtPixelInfo.Text = String.Format(unEdLanguage.UpdateLanguageOfItem("unEdFrmRaster.pixel_info"), objRasters(m_TableName).BitmapPixelSize.X, objRasters(m_TableName).BitmapPixelSize.Y)
                cbDataType.SelectedItem = objRasters(m_TableName).RasterDataType
                txtNoData.Text = objRasters(m_TableName).DataNoValue
                txtMaxValue.Text = objRasters(m_TableName).DataMaxValue
                txtMinValue.Text = objRasters(m_TableName).DataMinValue
                ' Corners are shown in full (round-trip format): Apply writes the shown text back, so
                ' a corner that is not edited keeps its stored value.
                txtULCX.Text = objRasters(m_TableName).UpperLeftCorner.X.ToString("R")
                txtULCY.Text = objRasters(m_TableName).UpperLeftCorner.Y.ToString("R")
                txtLRCX.Text = objRasters(m_TableName).LowerRightCorner.X.ToString("R")
                txtLRCY.Text = objRasters(m_TableName).LowerRightCorner.Y.ToString("R")
                picMaxValueColor.BackColor = objRasters(m_TableName).MaxValueColor
                picMinValueColor.BackColor = objRasters(m_TableName).MinValueColor
                If objRasters(m_TableName).RasterColorTable IsNot Nothing Then
                    ' The grid gets one row per distinct value. Column 0 holds the value, column 1
                    ' shows the colour as its cell background, and column 2 shows the RGB text.
                    Dim arr() As Integer = objRasters(m_TableName).DistinctValues
                    If arr IsNot Nothing Then
                        Dim col_entry As OSGeo.GDAL.ColorEntry = Nothing
                        Dim len As Integer = arr.Count
                        gridColorTable.RowCount = len
                        For i As Integer = 0 To len - 1
                            gridColorTable.Item(0, i).Value = arr(i)
                            col_entry = objRasters(m_TableName).RasterColorTable.GetColorEntry(arr(i))
                            ' c1, c2 and c3 are used as red, green and blue. The three-argument
                            ' FromArgb gives an opaque colour, so c4 is not shown.
                            gridColorTable.Item(1, i).Style.BackColor = System.Drawing.Color.FromArgb(Convert.ToInt32(col_entry.c1), Convert.ToInt32(col_entry.c2), Convert.ToInt32(col_entry.c3))
                            gridColorTable.Item(2, i).Value = String.Format(unEdLanguage.UpdateLanguageOfItem("unEdFrmRaster.rgb"), col_entry.c1, col_entry.c2, col_entry.c3)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:EditRasterCoordinates", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Aktualizace typu dat rastru podle formulare
    ''' </summary>
    Private Sub UpdateRasterInfo()
        ' Whatever item is selected in the combo box is assigned as the raster data type.
        objRasters(m_TableName).RasterDataType = cbDataType.SelectedItem()
    End Sub

    ''' <summary>
    ''' Aktualizace objektove definice rastru podle formularu
    ''' </summary>
    Private Sub UpdateRasterCoordinates()
        ' Each corner coordinate is parsed on its own, in the current culture, as is the "R" text
        ' written by FillProperty. Text that does not parse leaves only that coordinate unchanged.
        ' For example, "abc" in txtULCX keeps the old X, while "12.5" in txtULCY sets Y to 12.5.
        ' The variable val is reused because TryParse overwrites it each time.
        Dim val As Double = 0
        If Double.TryParse(txtULCX.Text, val) Then
            objRasters(m_TableName).UpperLeftCorner.X = val
        End If
        If Double.TryParse(txtULCY.Text, val) Then
            objRasters(m_TableName).UpperLeftCorner.Y = val
        End If
        If Double.TryParse(txtLRCX.Text, val) Then
            objRasters(m_TableName).LowerRightCorner.X = val
        End If
        If Double.TryParse(txtLRCY.Text, val) Then
            objRasters(m_TableName).LowerRightCorner.Y = val
        End If
    End Sub

    ''' <summary>
    ''' Aktualizace hodnot barevne tabulky rastru podle formulare
    ''' </summary>
    Private Sub UpdateRasterColors()
        ' Both end colours are written on every Apply, even when they were not changed.
        objRasters(m_TableName).MaxValueColor = picMaxValueColor.BackColor
        objRasters(m_TableName).MinValueColor = picMinValueColor.BackColor

        ' The colour table is updated only when the raster has one and the grid was filled from
        ' it.
        If objRasters(m_TableName).RasterColorTable IsNot Nothing AndAlso gridColorTable.RowCount > 0 Then
            Dim entry As OSGeo.GDAL.ColorEntry = Nothing
            Dim i As Integer
            Dim row_value As Integer = 0
            For i = 0 To gridColorTable.RowCount - 1
                ' A row whose value does not parse as an Integer is skipped. Otherwise the stored
                ' entry is fetched, its RGB is replaced from the cell background and it is written
                ' back. For example, value 3 with a red cell sets entry 3 to 255, 0, 0, and c4
                ' keeps the value it was read with.
                If Integer.TryParse(gridColorTable.Item(0, i).Value, row_value) Then
                    entry = objRasters(m_TableName).RasterColorTable.GetColorEntry(row_value)
                    entry.c1 = gridColorTable.Item(1, i).Style.BackColor.R
                    entry.c2 = gridColorTable.Item(1, i).Style.BackColor.G
                    entry.c3 = gridColorTable.Item(1, i).Style.BackColor.B
                    objRasters(m_TableName).RasterColorTable.SetColorEntry(row_value, entry)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only direct children of the form are moved, and the exact-type check skips subclasses of
    ''' GroupBox. Passing Nothing leaves every group box off screen.
    ''' </summary>
    Private Sub DisapearAllPanels(ByVal active_panel As GroupBox)

        ' All groupboxes will be moved right off main form
        For Each ctrl As GroupBox In Controls.OfType(Of GroupBox)
            If ctrl.GetType Is GetType(GroupBox) Then
                ' Width + 100 places the box beyond the form's right edge, so it stays loaded but
                ' cannot be seen.
                ctrl.Left = (Me.Width + 100)
            End If
        Next

        ' The active one moved to the seat
        If active_panel IsNot Nothing Then
            active_panel.Left = GB_X
            active_panel.Top = GB_Y
            ' Focus moves into the panel just shown.
            active_panel.Focus()
        End If
    End Sub

End Class
