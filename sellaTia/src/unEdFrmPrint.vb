' Shows a print dialog that previews and prints one of three kinds of docked form: a plan, a
' report layout or a table editor. One PrintDocument is shared by the preview control and the
' Print button, so every page, whether previewed or printed, passes through PrintPage_Event. That
' handler converts the page settings to printer pixels and hands drawing to the form's own
' PrinterPlotter, or to PrintDataGridView for the table editor. FormToPrint has to be set first:
' it fills the printer list, applies margins, orientation and paper for the form's type, and
' builds the preview. The row cursor _mCurrentRow carries table printing from page to page and is
' reset whenever a new print run or preview starts.
Option Explicit On
Imports System.Drawing.Printing
Imports WeifenLuo.WinFormsUI.Docking

Friend Class unEdFrmPrint
    ''' <summary>
    ''' Single document used by both the preview control and real printing. Its DefaultPageSettings
    ''' holds margins and paper sizes in hundredths of an inch, which PrintPage_Event and
    ''' PrepareShowDialog read.
    ''' </summary>
    Dim pg As PrintDocument

    Private _mFormToPrint As IDockContent

    ''' <summary>
    ''' Index of the next grid row PrintDataGridView will draw. It survives between PrintPage calls
    ''' so a long table continues on the next page, and it must be reset to 0 before each new run.
    ''' </summary>
    Private _mCurrentRow As Integer = 0

    Private hlp As HelpProvider

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetHelpNavigatorAttributes(hlp, Me)

        pg = New PrintDocument()
        pg.PrinterSettings = New PrinterSettings
        ' The handler is attached once here. Both preview rendering and pg.Print() raise
        ' PrintPage, so both draw through PrintPage_Event.
        AddHandler pg.PrintPage, AddressOf PrintPage_Event

    End Sub

    ''' <summary>
    ''' Setting this chooses the page setup from the form's concrete type and rebuilds the preview.
    ''' A form of any other type keeps the current page settings, and any exception is logged rather
    ''' than thrown.
    ''' </summary>
    Public Property FormToPrint() As IDockContent
        Get
            Return _mFormToPrint
        End Get
        Set(ByVal vFormToPrint As IDockContent)
            Try
                _mFormToPrint = vFormToPrint

                'naplneni Combo tiskaren
                If cbPrinters.Items.Count < 1 Then
                    ' The setter can run before Load, so the printer list is filled here while it
                    ' is still empty. Load repeats the same check and then skips refilling.
                    FillComboByPrinterNames()
                End If

                'tisk percelniho listu
                If _mFormToPrint.GetType Is GetType(unEdFrmPlan) Then
                    ' oblast hranic vykrelovani
                    pg.DefaultPageSettings.Margins.Left = 39
                    ' Margins are in hundredths of an inch: 39 × 0.254 ≈ 9.9 mm, which
                    ' PrepareShowDialog shows as 10 mm.
                    pg.DefaultPageSettings.Margins.Top = 39
                    pg.DefaultPageSettings.Margins.Right = 39
                    pg.DefaultPageSettings.Margins.Bottom = 39
                    ' orientace
                    pg.DefaultPageSettings.Landscape = True
                ElseIf _mFormToPrint.GetType Is GetType(unEdFrmLayout) Then
                    ' For a report layout, the first installed printer that offers the layout's
                    ' paper is chosen. Only when that printer is also listed in the combo are the
                    ' layout's margins, orientation and paper copied into pg.
                    Dim sReportLayoutName As String = CType(_mFormToPrint, unEdFrmLayout).ReportLayoutName
                    ' As a side effect this sets pg's printer to the matching printer. When
                    ' nothing matches, it leaves the last installed printer tried.
                    If SetFirstCorrespondingPrinterName(objReportLayouts(sReportLayoutName).Page) Then
                        If cbPrinters.Items.Contains(pg.PrinterSettings.PrinterName) Then
                            ' Changing the selection raises cbPrinters_SelectedIndexChanged, which
                            ' refreshes the preview with the old margins. The PrepareShowDialog
                            ' call at the end of the setter redraws it with the layout's values.
                            cbPrinters.SelectedIndex = cbPrinters.Items.IndexOf(pg.PrinterSettings.PrinterName)
                            pg.DefaultPageSettings.Margins.Left = objReportLayouts(sReportLayoutName).Margins.Left
                            pg.DefaultPageSettings.Margins.Top = objReportLayouts(sReportLayoutName).Margins.Top
                            pg.DefaultPageSettings.Margins.Right = objReportLayouts(sReportLayoutName).Margins.Right
                            pg.DefaultPageSettings.Margins.Bottom = objReportLayouts(sReportLayoutName).Margins.Bottom
                            pg.DefaultPageSettings.Landscape = objReportLayouts(sReportLayoutName).Landscape
                            pg.DefaultPageSettings.PaperSize = objReportLayouts(sReportLayoutName).Page
                        End If
                    End If
                ElseIf _mFormToPrint.GetType Is GetType(unEdFrmTableEdit) Then
                    ' oblast hranic vykrelovani
                    pg.DefaultPageSettings.Margins.Left = 39
                    pg.DefaultPageSettings.Margins.Top = 39
                    pg.DefaultPageSettings.Margins.Right = 39
                    pg.DefaultPageSettings.Margins.Bottom = 39
                    ' orientace
                    pg.DefaultPageSettings.Landscape = True
                End If

                ' Refreshes the text fields and the preview with the settings just applied, and
                ' resets the row cursor.
                Me.PrepareShowDialog()

            Catch ex As Exception
                GlobalWriteError("unEdFrmPrint:FormToPrint(Set)", ex, "", "unEd")
            End Try
        End Set
    End Property

#Region "Event handlery"

    Private Sub unEdFrmPrint_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The second argument is passed through to the shared language routine unchanged.
            UpdateLanguageOfForm(Me, True)

            'naplneni Combo tiskaren
            If cbPrinters.Items.Count < 1 Then
                FillComboByPrinterNames()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmPrint:unEdFrmPrint_Load", ex, "", "unEd")
        End Try
    End Sub

    Private Sub unEdFrmPrint_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Selects the printer pg already targets (a new PrinterSettings starts on the default
        ' printer) or else the first listed one. An empty list leaves nothing selected.
        If cbPrinters.Items.Count > 0 Then
            If cbPrinters.Items.Contains(pg.PrinterSettings.PrinterName) Then
                cbPrinters.SelectedIndex = cbPrinters.Items.IndexOf(pg.PrinterSettings.PrinterName)
            Else
                cbPrinters.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub unEdFrmPrint_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'nastavi velikost prehledu
        With Me.PrintPreviewControl1
            ' The preview fills the form with space kept around it. For example, Top = 12 gives a
            ' height of form height − 72. Width is only changed while the computed value is
            ' positive, so a very narrow form cannot set a zero or negative width.
            .Height = Me.Height - (6 * .Top)
            Dim intWidth As Integer = Me.Width - (4 * .Left) - grbPage.Width
            If intWidth > 0 Then
                .Width = intWidth
            End If
        End With
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        Try
            ' The preview may already have consumed rows, so printing would start mid-table
            ' without this reset.
            _mCurrentRow = 0 'zajistuje zacatek tisku od prvniho radku
            If Not _mFormToPrint Is Nothing Then

                'tisk percelniho listu
                If _mFormToPrint.GetType Is GetType(unEdFrmPlan) Then

                    Dim frm As unEdFrmPlan = CType(_mFormToPrint, unEdFrmPlan)
                    ' The document name feeds the print file name after invalid file-name
                    ' characters are replaced.
                    pg.DocumentName = (String.Format("{0} - {1}", unEdDeclare.ApplicationInfo.ProductName, frm.PlanName))
                    pg.PrinterSettings.PrintFileName = RemoveInvalidCharsFromFileName(pg.DocumentName)
                    Clipboard.Clear()
                    ' The full path this file name would have under the application directory is
                    ' put on the clipboard, replacing whatever was there.
                    Clipboard.SetText(My.Computer.FileSystem.CombinePath(ApplicationInfo.DirectoryPath, pg.PrinterSettings.PrintFileName))
                    pg.Print()

                    'tisk vystupni sestavy
                ElseIf _mFormToPrint.GetType Is GetType(unEdFrmLayout) Then

                    ' A GlobalTemplate layout bound to a known grid is printed once per selected
                    ' grid item. Every other layout prints as a single document in the Else
                    ' branch.
                    Dim frm As unEdFrmLayout = CType(_mFormToPrint, unEdFrmLayout)
                    'pokud je sestava typu GlobalTemplate s gridem
                    If (objReportLayouts(frm.ReportLayoutName).Type = unEdDeclare.enumLayoutType.GlobalTemplate) AndAlso _
                    (objReportLayouts(frm.ReportLayoutName).GridName.Length > 0) AndAlso _
                    (objGrids.ContainsKey(objReportLayouts(frm.ReportLayoutName).GridName)) Then

                        Dim layout As unEdReportLayout = objReportLayouts(frm.ReportLayoutName)

                        'formular vyber z listu
                        Dim frmList As New unEdFrmList
                        frmList.Text = unEdLanguage.UpdateLanguageOfItem("unEdFrmPrint.select_layout_grid_item")
                        frmList.ListAllLayoutGridObjects(objGrids(layout.GridName))
                        frmList.ShowDialog()

                        If frmList.DialogResult = Windows.Forms.DialogResult.OK Then
                            If frmList.lstList.SelectedItems.Count > 0 Then
                                ' Loops over all items instead of SelectedItems so that index is
                                ' the grid position given to layout.GridIndex. Selecting items 0
                                ' and 2, for example, sends two separate print jobs.
                                For index As Integer = 0 To frmList.lstList.Items.Count - 1
                                    If frmList.lstList.GetSelected(index) Then
                                        layout.GridIndex = index
                                        ' Redraws the preview so it shows the grid item now
                                        ' selected.
                                        PrintPreviewControl1.Refresh()
                                        ' Each job is named after its grid item, so every selected
                                        ' item gets a distinct print file name.
                                        pg.DocumentName = String.Format("{0} - {1} - {2}.print", ApplicationInfo.ProductName, frm.ReportLayoutName, objGrids(layout.GridName).grid(index).name)
                                        pg.PrinterSettings.PrintFileName = RemoveInvalidCharsFromFileName(pg.DocumentName)
                                        Clipboard.Clear()
                                        Clipboard.SetText(My.Computer.FileSystem.CombinePath(ApplicationInfo.DirectoryPath, pg.PrinterSettings.PrintFileName))
                                        pg.Print()
                                    End If
                                Next
                            End If
                        End If
                        ' Runs whatever the dialog returned. A form shown with ShowDialog is not
                        ' disposed when it closes, so Dispose is called here.
                        frmList.Close()
                        frmList.Dispose()
                    Else
                        ' Reached for non-template layouts and for template layouts whose grid
                        ' name is empty or not in objGrids.
                        pg.DocumentName = (String.Format("{0} - {1}", unEdDeclare.ApplicationInfo.ProductName, frm.ReportLayoutName))
                        pg.PrinterSettings.PrintFileName = RemoveInvalidCharsFromFileName(pg.DocumentName)
                        Clipboard.Clear()
                        Clipboard.SetText(My.Computer.FileSystem.CombinePath(ApplicationInfo.DirectoryPath, pg.PrinterSettings.PrintFileName))
                        pg.Print()
                    End If

                    'tisk formulare
                ElseIf _mFormToPrint.GetType Is GetType(unEdFrmTableEdit) Then

                    Dim frm As unEdFrmTableEdit = CType(_mFormToPrint, unEdFrmTableEdit)
                    ' Table-editor output is named after the tab caption.
                    pg.DocumentName = (String.Format("{0} - {1}", unEdDeclare.ApplicationInfo.ProductName, frm.TabText))
                    pg.PrinterSettings.PrintFileName = RemoveInvalidCharsFromFileName(pg.DocumentName)
                    Clipboard.Clear()
                    Clipboard.SetText(My.Computer.FileSystem.CombinePath(ApplicationInfo.DirectoryPath, pg.PrinterSettings.PrintFileName))
                    pg.Print()

                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmPrint:cmdPrint_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Only closes the dialog; pg's settings are not rolled back.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPage.Click
        Try
            Dim pgDialog As New PageSetupDialog
            ' Cloned so the margin rewrite below can be undone if the user cancels.
            Dim originalMargins As Margins = CType(pg.DefaultPageSettings.Margins.Clone, Margins)
            pgDialog.Document = pg
            With pgDialog
                'konverze mm -> 0,01 inch na obou OS stejne
                With pg.DefaultPageSettings
                    ' Each margin is rounded to whole millimetres and stored as ten times that
                    ' figure, as the original comment notes for both systems. For example, 39 →
                    ' 9.906 mm → 10 → 100.
                    .Margins.Left = CInt(10 * Math.Round(.Margins.Left * 0.254, 0))
                    .Margins.Top = CInt(10 * Math.Round(.Margins.Top * 0.254, 0))
                    .Margins.Right = CInt(10 * Math.Round(.Margins.Right * 0.254, 0))
                    .Margins.Bottom = CInt(10 * Math.Round(.Margins.Bottom * 0.254, 0))
                End With

                .PageSettings = pg.DefaultPageSettings
                .PrinterSettings = pg.PrinterSettings
            End With
            ' On OK the dialog's settings replace pg's and the preview is rebuilt. On cancel only
            ' the margins are restored, because the rewrite above changed nothing else.
            If pgDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                pg.DefaultPageSettings = pgDialog.PageSettings
                pg.PrinterSettings = pgDialog.PrinterSettings
                PrepareShowDialog()
            Else
                pg.DefaultPageSettings.Margins = originalMargins
            End If
            ' The dialog is disposed on both the OK and Cancel paths.
            pgDialog.Dispose()
        Catch ex As Exception
            GlobalWriteError("unEdFrmPrint:btnPage_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cbPrinters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbPrinters.SelectedIndexChanged
        ' SelectedIndex is −1 when nothing is selected, for example after the combo is cleared.
        If cbPrinters.SelectedIndex > -1 Then
            pg.PrinterSettings.PrinterName = cbPrinters.Items.Item(cbPrinters.SelectedIndex).ToString
            ' The preview is only rebuilt for a printer the system reports as valid, so rendering
            ' against an unusable printer is avoided.
            If pg.PrinterSettings.IsValid Then
                PrepareShowDialog()
            End If
        End If
    End Sub

    Private Sub PrintPage_Event(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim PrintAreaWidth, PrintAreaHeight As Integer
        Dim dpiCoefX, dpiCoefY As Single
        Dim Margins As Point
        Try
            'zjisteni parametru nastaveni (pocitano v pixelech)
            With pg.DefaultPageSettings
                ' Resolution ÷ 100 turns hundredths of an inch into printer pixels. At 600 dpi the
                ' factor is 6, so an 1169-wide landscape A4 page with 39 + 39 margins gives (1169
                ' − 78) × 6 = 6546 pixels of width.
                dpiCoefX = CSng(.PrinterResolution.X / 100)
                dpiCoefY = CSng(.PrinterResolution.Y / 100)
                'velikost oblasti kresby
                'nasobeno konverzn. koeficienty hr/inch -> paper -> dpi
                PrintAreaWidth = CInt(((.Bounds.Width - .Margins.Left - .Margins.Right)) * dpiCoefX)
                PrintAreaHeight = CInt(((.Bounds.Height - .Margins.Top - .Margins.Bottom)) * dpiCoefY)
                'pocatek (delta) - oproti pocatku papiru
                Margins.X = CInt(((.Margins.Left - .HardMarginX)) * dpiCoefX)
                ' The offsets are measured from the hard margin, because the page Graphics origin
                ' sits at the printable corner by default. For example, (39 − 17) × 6 = 132
                ' pixels.
                Margins.Y = CInt(((.Margins.Top - .HardMarginY)) * dpiCoefY)
            End With

            'Nastaveni jednotek na Pixel
            e.Graphics.PageUnit = GraphicsUnit.Pixel

            ' With PageUnit set to Pixel above, these pixel values can be drawn directly. A null
            ' form or an unhandled type prints a blank page.
            If Not _mFormToPrint Is Nothing Then

                'tisk percelniho listu
                If _mFormToPrint.GetType Is GetType(unEdFrmPlan) Then
                    ' Plans and layouts draw themselves in one call, so they always produce a
                    ' single page.
                    CType(_mFormToPrint, unEdFrmPlan).PrinterPlotter(Margins, PrintAreaWidth, PrintAreaHeight, e.Graphics, 0, True)

                    'tisk vystupni sestavy
                ElseIf _mFormToPrint.GetType Is GetType(unEdFrmLayout) Then
                    CType(_mFormToPrint, unEdFrmLayout).PrinterPlotter(Margins, PrintAreaWidth, PrintAreaHeight, e.Graphics, 0, True)

                    'tisk formulare
                ElseIf _mFormToPrint.GetType Is GetType(unEdFrmTableEdit) Then
                    Dim frm As unEdFrmTableEdit = CType(_mFormToPrint, unEdFrmTableEdit)
                    ' True means rows are left over. HasMorePages then makes the framework call
                    ' this handler again, and drawing resumes at _mCurrentRow.
                    If PrintDataGridView(frm.DataGrid, e.Graphics, Margins, PrintAreaWidth, PrintAreaHeight) Then
                        e.HasMorePages = True
                    End If
                End If

            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmPrint:PrintDocument1_PrintPage", ex, "", "unEd")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' naplni combo seznamem tiskaren
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillComboByPrinterNames()
        ' Cleared first so repeated calls do not duplicate entries.
        cbPrinters.Items.Clear()
        ' A separate settings object is used for probing so that pg's chosen printer is not
        ' changed. Only printers reporting IsValid are listed.
        Dim probeSettings As New PrinterSettings
        For Each iPrinter As String In PrinterSettings.InstalledPrinters
            probeSettings.PrinterName = iPrinter
            If probeSettings.IsValid Then
                cbPrinters.Items.Add(iPrinter)
            End If
        Next
    End Sub

    Private Sub PrepareShowDialog()
        Try
            With pg.DefaultPageSettings
                ' Paper sizes in hundredths of an inch become millimetres. For example, 827 × 1169
                ' → 210 × 297. Width and height are shown as stored in both orientations.
                txtName.Text = .PaperSize.PaperName
                If .Landscape Then
                    txtOrientation.Text = UpdateLanguageOfItem("unEdFrmPrint.landscape")
                    txtSize.Text = String.Format(UpdateLanguageOfItem("unEdFrmPrint.page_size"), CInt(.PaperSize.Width * 0.254), CInt(.PaperSize.Height * 0.254))
                Else
                    txtOrientation.Text = UpdateLanguageOfItem("unEdFrmPrint.portrait")
                    txtSize.Text = String.Format(UpdateLanguageOfItem("unEdFrmPrint.page_size"), CInt(.PaperSize.Width * 0.254), CInt(.PaperSize.Height * 0.254))
                End If
                ' Margins appear in whole millimetres, so 39 shows as 10.
                txtMarginsLeft.Text = Math.Round(.Margins.Left * 0.254, 0).ToString
                txtMarginsTop.Text = Math.Round(.Margins.Top * 0.254, 0).ToString
                txtMarginsRight.Text = Math.Round(.Margins.Right * 0.254, 0).ToString
                txtMarginsBottom.Text = Math.Round(.Margins.Bottom * 0.254, 0).ToString
            End With
            ' Every preview rebuild starts the table from its first row.
            _mCurrentRow = 0 'zajistuje zacatek tisku od prvniho radku

            Dim printpreview As PrintPreviewControl = Me.PrintPreviewControl1
            With printpreview
                .Document = pg
                .AutoZoom = True
                ' Forces the preview to render again, which runs PrintPage_Event for every page
                ' and advances _mCurrentRow.
                .InvalidatePreview()
            End With

        Catch ex As Exception
            GlobalWriteError("unEdFrmPrint:PrepareShowDialog", ex, "", "unEd")
        End Try
    End Sub

#Region "Tisky"

    ''' <summary>
    ''' Draws one page of the grid: the header row, then visible rows from _mCurrentRow until the
    ''' page is full. It returns True when rows remain. Sizes are in screen pixels and are scaled to
    ''' printer pixels.
    ''' </summary>
    Private Function PrintDataGridView(ByVal DataGrid As System.Windows.Forms.DataGridView, ByVal hDc As Graphics, ByVal pxMargins As Point, ByVal pxPrintAreaWidth As Integer, ByVal pxPrintAreaHeight As Integer) As Boolean
        Dim pb As Pen = Nothing
        Dim sbText As SolidBrush = Nothing
        Dim sf As StringFormat = Nothing
        Try
            pb = New Pen(DataGrid.GridColor, 1.0!)
            sbText = New SolidBrush(DataGrid.ForeColor)
            sf = New StringFormat()
            '
            sf.FormatFlags = StringFormatFlags.NoWrap
            ' Text stays on one line and is cut with an ellipsis inside its cell rectangle.
            sf.Trimming = StringTrimming.EllipsisCharacter
            '
            Dim drawPoint As Point = pxMargins
            Dim PageSettingsCurrent As PageSettings = pg.DefaultPageSettings
            'prepocet rozliseni tiskarny a obrazovky
            Dim scaleX As Single
            Dim framegraph As Graphics = Me.CreateGraphics()
            ' The scale factor is printer dpi ÷ screen dpi. For example, 600 ÷ 96 = 6.25, so a
            ' 100-pixel column prints 625 pixels wide.
            scaleX = PageSettingsCurrent.PrinterResolution.X / framegraph.DpiX
            Dim scaleY As Single
            scaleY = PageSettingsCurrent.PrinterResolution.Y / framegraph.DpiY
            framegraph.Dispose()

            ' The header row is repeated at the top of every page, because each page call
            ' re-enters here.
            If DataGrid.ColumnHeadersVisible = True Then
                For ColumnIndex As Integer = 0 To DataGrid.Columns.Count - 1
                    If DataGrid.Columns(ColumnIndex).Visible Then
                        Dim hcCell As DataGridViewColumnHeaderCell = DataGrid.Columns(ColumnIndex).HeaderCell

                        'ukonceni radku pokud je dalsi sloupec mimo plochu pro vykreslovani
                        If CInt(drawPoint.X + (hcCell.Size.Width * scaleX)) > (pxPrintAreaWidth + pxMargins.X) Then
                            ' The row stops at the first column that would cross the right edge.
                            ' Later columns are not tried, even if they would fit.
                            Exit For
                        End If

                        ' Maps the cell's alignment to horizontal (Alignment) and vertical
                        ' (LineAlignment) placement. NotSet and other values fall back to
                        ' middle-left.
                        Select Case hcCell.Style.Alignment
                            Case DataGridViewContentAlignment.BottomLeft
                                sf.Alignment = StringAlignment.Near
                                sf.LineAlignment = StringAlignment.Far
                            Case DataGridViewContentAlignment.BottomCenter
                                sf.Alignment = StringAlignment.Center
                                sf.LineAlignment = StringAlignment.Far
                            Case DataGridViewContentAlignment.BottomRight
                                sf.Alignment = StringAlignment.Far
                                sf.LineAlignment = StringAlignment.Far
                            Case DataGridViewContentAlignment.MiddleLeft
                                sf.Alignment = StringAlignment.Near
                                sf.LineAlignment = StringAlignment.Center
                            Case DataGridViewContentAlignment.MiddleCenter
                                sf.Alignment = StringAlignment.Center
                                sf.LineAlignment = StringAlignment.Center
                            Case DataGridViewContentAlignment.MiddleRight
                                sf.Alignment = StringAlignment.Far
                                sf.LineAlignment = StringAlignment.Center
                            Case DataGridViewContentAlignment.TopLeft
                                sf.Alignment = StringAlignment.Near
                                sf.LineAlignment = StringAlignment.Near
                            Case DataGridViewContentAlignment.TopCenter
                                sf.Alignment = StringAlignment.Center
                                sf.LineAlignment = StringAlignment.Near
                            Case DataGridViewContentAlignment.TopRight
                                sf.Alignment = StringAlignment.Far
                                sf.LineAlignment = StringAlignment.Near
                            Case Else
                                sf.Alignment = StringAlignment.Near
                                sf.LineAlignment = StringAlignment.Center
                        End Select

                        ' The border is drawn even when the header has no value.
                        hDc.DrawRectangle(pb, drawPoint.X, drawPoint.Y, hcCell.Size.Width * scaleX, hcCell.Size.Height * scaleY)
                        ' Null or DBNull header values leave the cell blank.
                        If hcCell.Value IsNot Nothing AndAlso Not hcCell.Value.GetType Is GetType(System.DBNull) Then
                            hDc.DrawString(hcCell.Value.ToString, DataGrid.Font, sbText, New RectangleF(drawPoint.X, drawPoint.Y, hcCell.Size.Width * scaleX, hcCell.Size.Height * scaleY), sf)
                        End If
                        'nasobeno koeficientem
                        drawPoint.X = CInt(drawPoint.X + (hcCell.Size.Width * scaleX))
                        hcCell = Nothing
                    End If 'If DataGrid.Columns(ColumnIndex).Visible Then
                Next 'For ColumnIndex As Integer = 0 To DataGrid.Columns.Count - 1

                drawPoint.X = pxMargins.X
                ' All headers share one row height, taken from column 0, to move down to the first
                ' data row.
                drawPoint.Y = CInt(drawPoint.Y + (DataGrid.Columns.Item(0).HeaderCell.Size.Height * scaleY)) 'pouziti na jednom radku u vsech - postup dolu
            End If 'If DataGrid.ColumnHeadersVisible = True Then 

            ' Starts at the cursor, so a continued page picks up where the previous page stopped.
            For RowIndex As Integer = _mCurrentRow To DataGrid.Rows.Count - 1

                If DataGrid.Rows(RowIndex).Visible Then

                    For CellIndex As Integer = 0 To DataGrid.Columns.Count - 1
                        If DataGrid.Columns(CellIndex).Visible Then

                            ' Item takes the column index first and the row index second.
                            Dim dgvCell As DataGridViewCell = DataGrid.Item(CellIndex, RowIndex)

                            'ukonceni radku pokud je dalsi sloupec mimo plochu pro vykreslovani
                            If CInt(drawPoint.X + (dgvCell.Size.Width * scaleX)) > (pxPrintAreaWidth + pxMargins.X) Then
                                ' Columns that do not fit are dropped for this row, just as in the
                                ' header row.
                                Exit For
                            End If

                            Select Case dgvCell.Style.Alignment
                                Case DataGridViewContentAlignment.BottomLeft
                                    sf.Alignment = StringAlignment.Near
                                    sf.LineAlignment = StringAlignment.Far
                                Case DataGridViewContentAlignment.BottomCenter
                                    sf.Alignment = StringAlignment.Center
                                    sf.LineAlignment = StringAlignment.Far
                                Case DataGridViewContentAlignment.BottomRight
                                    sf.Alignment = StringAlignment.Far
                                    sf.LineAlignment = StringAlignment.Far
                                Case DataGridViewContentAlignment.MiddleLeft
                                    sf.Alignment = StringAlignment.Near
                                    sf.LineAlignment = StringAlignment.Center
                                Case DataGridViewContentAlignment.MiddleCenter
                                    sf.Alignment = StringAlignment.Center
                                    sf.LineAlignment = StringAlignment.Center
                                Case DataGridViewContentAlignment.MiddleRight
                                    sf.Alignment = StringAlignment.Far
                                    sf.LineAlignment = StringAlignment.Center
                                Case DataGridViewContentAlignment.TopLeft
                                    sf.Alignment = StringAlignment.Near
                                    sf.LineAlignment = StringAlignment.Near
                                Case DataGridViewContentAlignment.TopCenter
                                    sf.Alignment = StringAlignment.Center
                                    sf.LineAlignment = StringAlignment.Near
                                Case DataGridViewContentAlignment.TopRight
                                    sf.Alignment = StringAlignment.Far
                                    sf.LineAlignment = StringAlignment.Near
                                Case Else
                                    sf.Alignment = StringAlignment.Near
                                    sf.LineAlignment = StringAlignment.Center
                            End Select

                            hDc.DrawRectangle(pb, drawPoint.X, drawPoint.Y, dgvCell.Size.Width * scaleX, dgvCell.Size.Height * scaleY)
                            ' Only text-box and combo-box cells print their formatted text. Cells
                            ' with another edit type, or none, get only their border.
                            Dim sEditTypeName As String = ""
                            If dgvCell.EditType IsNot Nothing Then
                                sEditTypeName = dgvCell.EditType.Name
                            End If
                            Select Case sEditTypeName
                                Case "DataGridViewTextBoxEditingControl"
                                    If dgvCell.FormattedValue.ToString.Length > 0 Then
                                        hDc.DrawString(dgvCell.FormattedValue.ToString, DataGrid.Font, sbText, New RectangleF(drawPoint.X, drawPoint.Y, dgvCell.Size.Width * scaleX, dgvCell.Size.Height * scaleY), sf)
                                    End If
                                Case "DataGridViewComboBoxEditingControl"
                                    If dgvCell.FormattedValue.ToString.Length > 0 Then
                                        hDc.DrawString(dgvCell.FormattedValue.ToString, DataGrid.Font, sbText, New RectangleF(drawPoint.X, drawPoint.Y, dgvCell.Size.Width * scaleX, dgvCell.Size.Height * scaleY), sf)
                                    End If
                            End Select
                            'nasobeno koeficientem
                            drawPoint.X = CInt(drawPoint.X + (dgvCell.Size.Width * scaleX))
                            dgvCell = Nothing
                        End If
                    Next

                    ' Moves back to the left margin and down by the row height × scaleY. For
                    ' example, a 22-pixel row at 6.25 advances 137 pixels after CInt.
                    drawPoint.X = pxMargins.X
                    drawPoint.Y = CInt(drawPoint.Y + (DataGrid.Rows(RowIndex).Height * scaleY))
                    ' Updated after each drawn row, so the next call starts at the following row.
                    _mCurrentRow = RowIndex + 1
                    ' Once the bottom edge is passed, the page ends. With a top offset of 132 and
                    ' an area of 4000, this happens after y exceeds 4132.
                    If (drawPoint.Y > pxPrintAreaHeight + pxMargins.Y) Then
                        drawPoint = pxMargins
                        Return True

                    End If

                End If
            Next RowIndex

        Catch ex As Exception
            GlobalWriteError("unEdFrmPrint:PrintDataGridView", ex, "", "unEd")
        Finally
            If pb IsNot Nothing Then pb.Dispose()
            If sbText IsNot Nothing Then sbText.Dispose()
            If sf IsNot Nothing Then sf.Dispose()
        End Try
        ' False means every row has been drawn, or an exception was logged.
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Returns True at the first valid installed printer that lists a paper of the same kind.
    ''' Custom papers must also match in size.
    ''' </summary>
    Private Function SetFirstCorrespondingPrinterName(ByVal ps As PaperSize) As Boolean
        Try
            For Each iPrinter As String In PrinterSettings.InstalledPrinters
                pg.PrinterSettings.PrinterName = iPrinter
                If pg.PrinterSettings.IsValid Then
                    For Each iPrintDocumentsPage As PaperSize In pg.PrinterSettings.PaperSizes
                        If iPrintDocumentsPage.Kind = ps.Kind Then
                            If ps.Kind = PaperKind.Custom Then
                                ' A custom paper matches in either orientation, so 500 × 700
                                ' matches 700 × 500. A mismatch moves on to the printer's next
                                ' paper.
                                If iPrintDocumentsPage.Width = ps.Width AndAlso iPrintDocumentsPage.Height = ps.Height OrElse _
                                iPrintDocumentsPage.Height = ps.Width AndAlso iPrintDocumentsPage.Width = ps.Height Then
                                    Return True
                                Else
                                    Continue For
                                End If
                            Else
                                Return True
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdFrmPrint:SetFirstCorrespondingPrinterName", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Each character invalid in file names is replaced with an underscore. For example, "A: B"
    ''' becomes "A_ B".
    ''' </summary>
    Private Function RemoveInvalidCharsFromFileName(ByVal sFileName As String) As String
        Dim invalidchars() As Char = System.IO.Path.GetInvalidFileNameChars
        For i As Integer = 0 To invalidchars.Count - 1
            If sFileName.Contains(invalidchars(i).ToString) Then
                sFileName = sFileName.Replace(invalidchars(i).ToString, "_")
            End If
        Next
        Return sFileName
    End Function

End Class
