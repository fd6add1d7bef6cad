''' <summary>
''' Holds one printable page layout (paper size, orientation, margins, folding-mark spacing and a
''' list of layout objects) and draws it on a Graphics, either as a zoomable, pannable on-screen
''' preview or for printing. Page sizes, margins and folding marks are kept in hundredths of an inch
''' and multiplied by 0.254 to get millimetres. They are then scaled to pixels by mNoPixelsInMM and
''' placed relative to the page origin DXY; ScaleRateRecalcul_DrawPage recomputes both of these on
''' every redraw. SetLayoutZoomMax fits the page to the view and sets the zoom bounds that
''' MouseWheel clamps to, so it belongs before interactive zooming. The insert, hit-test, reshape
''' and delete methods take pixel points and convert them with the DXY and scale left by the last
''' screen redraw, while the selection lives as a flag on each layout object. Exceptions in the
''' methods are passed to unEdMain.GlobalWriteError rather than thrown.
''' </summary>
<Serializable>
Friend Class unEdReportLayout


    Private mName As String = ""
    Private mType As unEdDeclare.enumLayoutType = unEdDeclare.enumLayoutType.Individual

    ''' <summary>
    ''' For a LayoutGrid object this name is copied into ObjName when it is inserted; the GridIndex
    ''' setter only touches objects when the name is non-empty.
    ''' </summary>
    Private mGridName As String = ""
    Private mGridIndex As Integer = 0

    ''' <summary>
    ''' Width and Height are in hundredths of an inch (the PaperSize convention) and stay in
    ''' portrait order; landscape is handled by swapping them at draw time.
    ''' </summary>
    Private mPage As Printing.PaperSize
    Private mLandscape As Boolean = False
    ''' <summary>
    ''' Used only as four LTRB distances in hundredths of an inch, not as a shape: Right and Bottom
    ''' are measured inward from the right and bottom page edges.
    ''' </summary>
    Private mMargins As Rectangle
    Private mShowMargins As Boolean = True

    ''' <summary>
    ''' Spacing between successive folding marks in the same units as the page, stepped from the
    ''' bottom-right margin corner by DrawMarginsAndFoldingMarks.
    ''' </summary>
    Private mFoldingMark As Size '(0.254mm)
    Private mShowFoldingMark As Boolean = True

    ''' <summary>
    ''' Pixels per page millimetre; on screen this is the device value times ZoomCorrection, and for
    ''' printing it is the device value alone.
    ''' </summary>
    Private mNoPixelsInMM As Double = 1
    ''' <summary>
    ''' Pixel position of the page's top-left corner from the last draw; every pixel-to-page
    ''' conversion subtracts it before dividing by mNoPixelsInMM.
    ''' </summary>
    Private DXY As Point

    Private Offset As Point ' Body of the paper within the drawing area (MovedPan)
    Private ZoomCorrection As Double = 1 ' Zoom of the drawing area
    ''' <summary>
    ''' Set by SetLayoutZoomMax to the fit-to-view zoom; MouseWheel keeps ZoomCorrection between one
    ''' hundredth of this and a hundred times this.
    ''' </summary>
    Private ZoomCorrectionMax As Double = 0.1 ' The correct display of the border of the subject


    ''' <summary>
    ''' Drawn in list order, so later objects paint over earlier ones; this is why IsSelected
    ''' prefers the last object hit.
    ''' </summary>
    Private mLayoutObjects As New List(Of unEdLayoutObject)

    Public Event PleaseRedraw()


    Public Sub New()

        ' Takes paper, orientation and margins from the default printer when one is installed;
        ' otherwise it falls back to A4 portrait (827 x 1169 hundredths of an inch) with one-inch
        ' (100) margins.
        Try
            Dim DefaultPrinterName As String = String.Empty
            If unEdMain.IsPrinterInstalled(DefaultPrinterName) = True Then
                With New Printing.PrinterSettings With {.PrinterName = DefaultPrinterName}.DefaultPageSettings
                    mPage = .PaperSize
                    mLandscape = .Landscape
                    mMargins = Rectangle.FromLTRB(.Margins.Left, .Margins.Top, .Margins.Right, .Margins.Bottom)
                End With
            Else
                mPage = New Printing.PaperSize(unEdLanguage.UpdateLanguageOfItem("names.page_A4"), 827, 1169)
                mLandscape = False
                mMargins = Rectangle.FromLTRB(100, 100, 100, 100)
            End If

            ' Starting scale before any Graphics is available; it is replaced on the first
            ' SetLayoutZoomMax or redraw.
            mNoPixelsInMM = unEdMain.Get_NoPXInMM_X(Nothing)
            ' The default spacing equals a whole A4 sheet, so on A4 with 100 margins the first
            ' step (727 - 827) already lies left of the left margin, and no marks are drawn until
            ' the spacing is changed.
            mFoldingMark.Width = 827 ' (0.254) mm
            mFoldingMark.Height = 1169 ' (0.254) mm

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:New", ex, "", "unEd")
        End Try

    End Sub
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property
    Public Property Type() As unEdDeclare.enumLayoutType
        Get
            Return mType
        End Get
        Set(ByVal value As unEdDeclare.enumLayoutType)
            mType = value
        End Set
    End Property
    Public Property GridName() As String
        Get
            Return mGridName
        End Get
        Set(ByVal value As String)
            mGridName = value
        End Set
    End Property
    Public Property GridIndex() As Integer
        Get
            Return mGridIndex
        End Get
        Set(ByVal value As Integer)
            mGridIndex = value
            'Frissítjük a rácsot tartalmazó ábrát
            If mLayoutObjects.Count > 0 AndAlso mType = unEdDeclare.enumLayoutType.GlobalTemplate _
                AndAlso mGridName.Length > 0 Then
                ' Only the first Plan object receives the new index; with no Plan object, or
                ' outside a GlobalTemplate layout, only the field changes.
                For i As Integer = 0 To mLayoutObjects.Count - 1
                    If mLayoutObjects(i).Type = unEdDeclare.enumLayoutObjectType.Plan Then
                        mLayoutObjects(i).ObjIndex = mGridIndex
                        Exit For
                    End If
                Next
            End If
        End Set
    End Property
    Public Property Page() As Printing.PaperSize
        Get
            Return mPage
        End Get
        Set(ByVal value As Printing.PaperSize)
            mPage = value
        End Set
    End Property
    Public Property Landscape() As Boolean
        Get
            Return mLandscape
        End Get
        Set(ByVal value As Boolean)
            mLandscape = value
        End Set
    End Property
    Public Property Margins() As Rectangle
        Get
            Return mMargins
        End Get
        Set(ByVal value As Rectangle)
            mMargins = value
        End Set
    End Property
    Public Property ShowMargins() As Boolean
        Get
            Return mShowMargins
        End Get
        Set(ByVal value As Boolean)
            mShowMargins = value
        End Set
    End Property
    Public Property FoldingMark() As Size
        Get
            Return mFoldingMark
        End Get
        Set(ByVal value As Size)
            mFoldingMark = value
        End Set
    End Property
    Public Property ShowFoldingMark() As Boolean
        Get
            Return mShowFoldingMark
        End Get
        Set(ByVal value As Boolean)
            mShowFoldingMark = value
        End Set
    End Property

    ''' <summary>
    ''' Hands out the live list, so callers that add or remove items change this layout directly;
    ''' the setter replaces the list outright.
    ''' </summary>
    Friend Property ListOfLayoutObjects() As List(Of unEdLayoutObject)
        Get
            Return mLayoutObjects
        End Get
        Set(ByVal value As List(Of unEdLayoutObject))
            mLayoutObjects = value
        End Set
    End Property

    Public Sub Redraw(ByVal hDc As Graphics, _
            ByVal px_width As Integer, ByVal px_height As Integer, _
            Optional ByVal bPrintPlot As Boolean = False)

        Try
            ' DXY is saved because printing forces it to 0,0, so objects are drawn relative to the
            ' printer's origin; restoring it afterwards keeps screen hit-testing consistent with
            ' the preview.
            Dim DXY_tmp As Point = DXY
            'if there is any changean recalculation is necessary
            'draw the page.
            ScaleRateRecalcul_DrawPage(hDc, px_width, px_height, bPrintPlot)

            ' In print mode ScaleRateRecalcul_DrawPage leaves DXY untouched, so it has to be
            ' zeroed here.
            If (bPrintPlot) Then
                DXY.X = 0
                DXY.Y = 0
            End If

            ' draw the plots
            If mLayoutObjects.Count > 0 Then

                For i As Integer = 0 To mLayoutObjects.Count - 1
                    mLayoutObjects(i).Redraw(hDc, DXY, mNoPixelsInMM, bPrintPlot)
                Next

            End If

            ' Drawn after the objects so the margin frame and marks stay visible on top of them;
            ' when printing it also uses the zeroed DXY.
            DrawMarginsAndFoldingMarks(hDc) ' Printing area (margins) and folding marks

            If (bPrintPlot) Then
                DXY = DXY_tmp
            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:Redraw", ex, "", "unEd")
        End Try

    End Sub
    ''' <summary>
    ''' Fits the whole page into the view with 10 px to spare, resets panning and records the result
    ''' as the zoom reference.
    ''' </summary>
    Public Sub SetLayoutZoomMax(ByVal hDc As Graphics, ByVal px_width As Integer, ByVal px_height As Integer)

        Try
            Offset.X = 0
            Offset.Y = 0

            ' Comparing page and view aspect ratios picks the limiting side: A4 portrait is 0.707
            ' and an 800 x 600 view is 1.333, so height limits, giving (600 - 10) / (1169 * 0.254
            ' = 296.9 mm) = 1.99 px per mm.
            Dim rAspectRatio As Double = mPage.Width / mPage.Height
            Dim pbAspectRatio As Double = px_width / px_height

            ' mPage stays in portrait order, so landscape uses Height as the visible width and
            ' Width as the visible height.
            If mLandscape = True Then
                rAspectRatio = mPage.Height / mPage.Width
                If rAspectRatio < pbAspectRatio Then
                    ZoomCorrection = (px_height - 10) / (mPage.Width * 0.254) ' (0.254) mm
                Else
                    ZoomCorrection = (px_width - 10) / (mPage.Height * 0.254) ' (0.254) mm
                End If

            Else
                If rAspectRatio < pbAspectRatio Then
                    ZoomCorrection = (px_height - 10) / (mPage.Height * 0.254) ' (0.254) mm
                Else
                    ZoomCorrection = (px_width - 10) / (mPage.Width * 0.254) ' (0.254) mm
                End If
            End If

            mNoPixelsInMM = unEdMain.Get_NoPXInMM_X(hDc)
            ' Dividing by the device pixels per millimetre turns the fitted scale into a zoom
            ' factor; with 1.99 px/mm and a device value of 3.78 the factor is about 0.53.
            ZoomCorrection /= mNoPixelsInMM
            ZoomCorrectionMax = ZoomCorrection

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:SetLayoutZoomMax", ex, "", "unEd")
        End Try

    End Sub
    ''' <summary>
    ''' Adds to the pan in pixels without redrawing; the shift shows up at the next
    ''' ScaleRateRecalcul_DrawPage, which adds Offset to the centred page origin.
    ''' </summary>
    Public Sub MoveOffset(ByVal dx As Integer, ByVal dy As Integer)

        Try
            Offset.X += dx
            Offset.Y += dy

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:SetOffset", ex, "", "unEd")
        End Try

    End Sub

#Region "List of Objects"
    ''' <summary>
    ''' DrawingPoints(0) and DrawingPoints(2) are taken as opposite corners in pixels, so at least
    ''' three points are needed. The object is added only if its type-specific dialog or input
    ''' succeeds, and any type not listed below is added with just position and size.
    ''' </summary>
    Public Sub InsertLayoutObject(ByVal DrawingPoints() As Point, _
            ByVal object_type As unEdDeclare.enumLayoutObjectType)

        Dim lObj As unEdLayoutObject
        Dim P0 As Point

        Try
            ' init
            lObj = New unEdLayoutObject
            lObj.Type = object_type
            lObj.parent = Me

            'Position
            P0.X = (DrawingPoints(0).X - DXY.X) / mNoPixelsInMM
            P0.Y = (DrawingPoints(0).Y - DXY.Y) / mNoPixelsInMM
            lObj.Position = P0

            'Size
            Dim width As Integer = (DrawingPoints(2).X - DXY.X) / mNoPixelsInMM - P0.X
            Dim height As Integer = (DrawingPoints(2).Y - DXY.Y) / mNoPixelsInMM - P0.Y
            ' A click without a drag gives width and height 0, which become a 20 x 20 object.
            If width < 20 Then width = 20
            If height < 20 Then height = 20
            lObj.Size = New Size(width, height)

            'pass
            Dim bPass As Boolean = True

            Select Case object_type

                ' Pressing OK with nothing selected still adds the object, without setting
                ' ObjName; only a non-OK result cancels.
                Case unEdDeclare.enumLayoutObjectType.Plan

                    'pl.: grid1
                    Dim pl As New unEdFrmList
                    pl.Text = unEdLanguage.UpdateLanguageOfItem("message.select_map_window_to_show")
                    pl.ListAllPlans()
                    pl.ShowDialog()

                    If pl.DialogResult = Windows.Forms.DialogResult.OK Then
                        If pl.lstList.SelectedIndex > -1 Then
                            lObj.ObjName = pl.lstList.SelectedItem.ToString
                        End If
                    Else
                        bPass = False
                    End If
                    pl.Close()
                    pl.Dispose()

                ' Stores both the legend name and its list position; the SubTypeLegend case below
                ' stores only the name.
                Case unEdDeclare.enumLayoutObjectType.ThemaLegend

                    ' A legend draws with the font of a text style.
                    lObj.Style = New sellaTia.Style.clsGraphicObjectTextStyle
                    Dim lg As New unEdFrmList
                    lg.Text = unEdLanguage.UpdateLanguageOfItem("message.select_legend_to_show")
                    lg.ListAllThematicMaps()
                    lg.ShowDialog()

                    If lg.DialogResult = Windows.Forms.DialogResult.OK Then
                        If lg.lstList.SelectedIndex > -1 Then
                            lObj.ObjName = lg.lstList.SelectedItem.ToString
                            lObj.ObjIndex = lg.lstList.SelectedIndex
                        End If
                    Else
                        bPass = False
                    End If
                    lg.Close()
                    lg.Dispose()

                Case unEdDeclare.enumLayoutObjectType.SubTypeLegend

                    lObj.Style = New sellaTia.Style.clsGraphicObjectTextStyle
                    Dim lg As New unEdFrmList
                    lg.Text = unEdLanguage.UpdateLanguageOfItem("message.select_sub_typ_legend_to_show")
                    lg.ListAllSystemFeatureTables()
                    lg.ShowDialog()

                    If lg.DialogResult = Windows.Forms.DialogResult.OK Then
                        If lg.lstList.SelectedIndex > -1 Then
                            lObj.ObjName = lg.lstList.SelectedItem.ToString
                        End If
                    Else
                        bPass = False
                    End If
                    lg.Close()
                    lg.Dispose()

                ' Needs no dialog, so this case always passes.
                Case unEdDeclare.enumLayoutObjectType.LayoutGrid

                    lObj.ObjName = mGridName ' grid name, if it is in a template file
                    lObj.Style = New sellaTia.Style.clsGraphicObjectRegionStyle

                ' The font size follows the box height (a 20-unit box gives 18); an empty entry,
                ' which is also what InputBox returns on cancel, means the object is not added.
                Case unEdDeclare.enumLayoutObjectType.Text

                    Dim rText As sellaTia.TypeLib.IGraphicObjectStyle
                    rText = New sellaTia.Style.clsGraphicObjectTextStyle
                    rText.Copy(lObj.Style)

                    With CType(rText, sellaTia.TypeLib.IGraphicObjectTextStyle)
                        .Text = InputBox(unEdLanguage.UpdateLanguageOfItem("message.enter_text_to_show"), "")
                        If (.Text.Length > 0) Then
                            .Font.Alignment = StringAlignment.Near
                            .Font.LineAlignment = StringAlignment.Near
                            .Font.Size = (lObj.Size.Height * 9 / 10)
                            lObj.Style = rText
                        Else
                            bPass = False
                        End If
                    End With

                ' Exactly one chosen file is required; zero files or a cancelled dialog leaves the
                ' object out.
                Case unEdDeclare.enumLayoutObjectType.Image

                    Dim FileNames As List(Of String) = Nothing
                    FileNames = unEdSystemDialogues.ShowOpenFileDialogue(2, unEdLanguage.UpdateLanguageOfItem("dialogue.insert_image"), False, True, "") 'Common File: All supported files!
                    If Not FileNames Is Nothing AndAlso FileNames.Count = 1 Then
                        lObj.Image = Drawing.Image.FromFile(FileNames(0))
                    Else
                        bPass = False
                    End If

                Case unEdDeclare.enumLayoutObjectType.Document

                    Dim FileNames As List(Of String) = Nothing
                    FileNames = unEdSystemDialogues.ShowOpenFileDialogue(3, unEdLanguage.UpdateLanguageOfItem("dialogue.insert_document"), False, True, "")
                    If Not FileNames Is Nothing AndAlso FileNames.Count = 1 Then
                        ' The file name is stored only when the active document is a layout form,
                        ' with a wait cursor shown during the assignment; otherwise the object is
                        ' still added without a file.
                        Dim pFrmFunctions As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
                        If pFrmFunctions.dockPanel.DocumentsCount > 0 Then
                            If pFrmFunctions.dockPanel.ActiveDocument.GetType Is GetType(unEdFrmLayout) Then
                                Dim actDocument As unEdFrmLayout = CType(pFrmFunctions.dockPanel.ActiveDocument, unEdFrmLayout)
                                actDocument.Cursor = System.Windows.Forms.Cursors.WaitCursor

                                lObj.OfficeFileName = FileNames(0)

                                actDocument.Cursor = System.Windows.Forms.Cursors.Default
                            End If
                        End If
                    Else
                        bPass = False
                    End If

            End Select

            If bPass Then
                mLayoutObjects.Add(lObj)
            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:InsertLayoutObject", ex, "", "unEd")
        End Try

    End Sub
    ''' <summary>
    ''' Returns True and fills SelectedPoints when the pixel position hits an object; the hit object
    ''' becomes the only selected one, and a miss clears every selection flag.
    ''' </summary>
    Public Function IsSelected(ByVal position As Point, ByRef SelectedPoints() As Point) As Boolean

        IsSelected = False

        Try
            If mLayoutObjects.Count > 0 Then

                ' Menetelődő Elem. azaz ami jelenleg ki van választva
                Dim ix As Integer = -1

                ' Positions convert into millimeter
                position.X = (position.X - DXY.X) / mNoPixelsInMM
                position.Y = (position.Y - DXY.Y) / mNoPixelsInMM

                ' Melyik LayoutObject című ?
                For i As Integer = 0 To mLayoutObjects.Count - 1
                    ' Every flag is overwritten by the hit test and then cleared again, so after
                    ' the loop all flags are False. ix keeps the last hit: if objects 0 and 2 both
                    ' contain the point, 2, the one drawn on top, wins.
                    mLayoutObjects(i).mSelected = mLayoutObjects(i).IsInsideRectangle(position)
                    ' Az Utolsó LayoutObject kiválasztása
                    If mLayoutObjects(i).mSelected = True Then
                        ix = i
                        mLayoutObjects(i).mSelected = False
                    End If
                Next

                ' Melyik LayoutObject van kiválasztva
                If ix > -1 Then
                    IsSelected = True

                    mLayoutObjects(ix).mSelected = True

                    ' Rajzpont értékek lekérdezése
                    mLayoutObjects(ix).GetDrawingPoints(DXY, mNoPixelsInMM, SelectedPoints)
                End If

            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:IsSelected", ex, "", "unEd")
        End Try

    End Function
    ''' <summary>
    ''' Returns the index of the first flagged object, or -1 when none is flagged or the list is
    ''' empty.
    ''' </summary>
    Public Function GetSelected() As Integer

        GetSelected = -1 ' Nincs kiválasztott alakzat

        Try
            For i As Integer = 0 To mLayoutObjects.Count - 1
                If mLayoutObjects(i).mSelected = True Then
                    GetSelected = i
                    Exit For
                End If
            Next

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:GetSelected", ex, "", "unEd")
        End Try

    End Function
    ''' <summary>
    ''' An index outside the list, such as -1, clears every selection.
    ''' </summary>
    Public Sub SetSelected(ByVal index As Integer)

        Try
            For i As Integer = 0 To mLayoutObjects.Count - 1
                If i = index Then
                    mLayoutObjects(i).mSelected = True
                Else
                    mLayoutObjects(i).mSelected = False
                End If
            Next

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:SetSelected", ex, "", "unEd")
        End Try

    End Sub
    ''' <summary>
    ''' Only the first selected object is reshaped; the pixel points are converted back using the
    ''' same DXY and scale as IsSelected.
    ''' </summary>
    Public Sub UpdateShapeOfSelectedLayoutObject(ByVal SelectedPoints() As Point)

        Try
            If mLayoutObjects.Count > 0 Then

                For i As Integer = 0 To mLayoutObjects.Count - 1
                    If mLayoutObjects(i).mSelected = True Then
                        mLayoutObjects(i).UpdateShape(DXY, mNoPixelsInMM, SelectedPoints)
                        Exit For
                    End If
                Next

            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:UpdateShapeOfSelectedLayoutObject", ex, "", "unEd")
        End Try

    End Sub
    Public Sub DeleteSelectedLayoutObject()

        Try
            If mLayoutObjects.Count > 0 Then

                ' Exit For is needed because RemoveAt shifts later items down while the loop bound
                ' was fixed at the start, so continuing could index past the end.
                For i As Integer = 0 To mLayoutObjects.Count - 1
                    If mLayoutObjects(i).mSelected = True Then
                        mLayoutObjects.RemoveAt(i)
                        Exit For
                    End If
                Next

            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:DeleteSelectedLayoutObject", ex, "", "unEd")
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Doubles or halves the zoom and keeps the page point under the cursor fixed on screen; sender
    ''' has to be a PictureBox, since any other type fails the casts and the failure is only logged.
    ''' </summary>
    Public Sub MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Try
            ' recalculating of the scale and redrawing.
            Dim fX, fY As Single

            ' Doubling and halving are clamped to ZoomCorrectionMax * 100 and ZoomCorrectionMax /
            ' 100, so repeated wheeling stops at those bounds.
            If e.Delta > 0 Then
                ZoomCorrection += ZoomCorrection
                If ZoomCorrection > 100 * ZoomCorrectionMax Then
                    ZoomCorrection = 100 * ZoomCorrectionMax
                End If
            Else
                ZoomCorrection -= ZoomCorrection / 2
                If ZoomCorrection < ZoomCorrectionMax / 100 Then
                    ZoomCorrection = ZoomCorrectionMax / 100
                End If
            End If

            ' Page position under the cursor measured with the old origin and scale.
            fX = (e.X - DXY.X) / mNoPixelsInMM
            fY = (e.Y - DXY.Y) / mNoPixelsInMM

            'jelenleg látott változást a képen előállítja.
            Using gScale As Graphics = CType(sender, PictureBox).CreateGraphics
                ' Recomputes DXY and mNoPixelsInMM for the new zoom; the page drawn here is
                ' cleared again by the Redraw below.
                ScaleRateRecalcul_DrawPage(gScale, CType(sender, PictureBox).Width, CType(sender, PictureBox).Height)
            End Using

            ' Where the same page point would land in pixels at the new zoom.
            fX = DXY.X + fX * mNoPixelsInMM
            fY = DXY.Y + fY * mNoPixelsInMM

            ' offset
            Offset.X = Offset.X + (e.X - fX)
            Offset.Y = Offset.Y + (e.Y - fY)
            Using hDC As Graphics = CType(sender, PictureBox).CreateGraphics
                hDC.CompositingMode = Drawing.Drawing2D.CompositingMode.SourceOver
                hDC.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                hDC.InterpolationMode = Drawing2D.InterpolationMode.Low
                hDC.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half

                Redraw(hDC, CType(sender, PictureBox).Width, CType(sender, PictureBox).Height)
            End Using

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:MouseWheel", ex, "", "unEd")
        End Try

    End Sub

    ''' <summary>
    ''' For printing it only sets the unzoomed scale and draws nothing; on screen it applies the
    ''' zoom, clears the canvas and draws the page as a white sheet centred in the view and moved by
    ''' Offset.
    ''' </summary>
    Private Sub ScaleRateRecalcul_DrawPage(ByVal hDc As Graphics, _
            ByVal px_width As Integer, ByVal px_height As Integer, _
            Optional ByVal bPrintPlot As Boolean = False)

        Try
            mNoPixelsInMM = unEdMain.Get_NoPXInMM_X(hDc)

            If Not bPrintPlot Then
                mNoPixelsInMM *= ZoomCorrection
            End If

            If Not bPrintPlot Then
                hDc.Clear(Color.LightGray) ' Canvas

                Dim R As Rectangle
                If mLandscape = True Then
                    ' middle
                    DXY.X = (px_width - mPage.Height * 0.254 * mNoPixelsInMM) / 2 + Offset.X
                    DXY.Y = (px_height - mPage.Width * 0.254 * mNoPixelsInMM) / 2 + Offset.Y
                    R = Rectangle.FromLTRB(DXY.X, DXY.Y, DXY.X + mPage.Height * 0.254 * mNoPixelsInMM, DXY.Y + mPage.Width * 0.254 * mNoPixelsInMM)
                Else
                    ' middle
                    DXY.X = (px_width - mPage.Width * 0.254 * mNoPixelsInMM) / 2 + Offset.X
                    DXY.Y = (px_height - mPage.Height * 0.254 * mNoPixelsInMM) / 2 + Offset.Y
                    R = Rectangle.FromLTRB(DXY.X, DXY.Y, DXY.X + mPage.Width * 0.254 * mNoPixelsInMM, DXY.Y + mPage.Height * 0.254 * mNoPixelsInMM)
                End If
                hDc.FillRectangle(Brushes.White, R)
                hDc.DrawRectangle(Pens.Black, R)
            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:ScaleRateRecalcul_DrawPage", ex, "", "unEd")
        End Try

    End Sub
    ''' <summary>
    ''' pts(0) becomes the bottom-right margin corner and pts(1) the top-left one, in pixels; in
    ''' landscape the page sides swap but the margins are applied as stored.
    ''' </summary>
    Private Sub DrawMarginsAndFoldingMarks(ByVal hDc As Graphics)

        Try
            Dim pts(3) As Point

            ' Page
            If mLandscape Then
                pts(0).X = DXY.X + (mPage.Height - mMargins.Right) * 0.254 * mNoPixelsInMM ' (0.254) mm
                pts(0).Y = DXY.Y + (mPage.Width - mMargins.Bottom) * 0.254 * mNoPixelsInMM ' (0.254) mm
            Else
                pts(0).X = DXY.X + (mPage.Width - mMargins.Right) * 0.254 * mNoPixelsInMM ' (0.254) mm
                pts(0).Y = DXY.Y + (mPage.Height - mMargins.Bottom) * 0.254 * mNoPixelsInMM ' (0.254)mm
            End If
            pts(1).X = DXY.X + mMargins.Left * 0.254 * mNoPixelsInMM ' (0.254) mm
            pts(1).Y = DXY.Y + mMargins.Top * 0.254 * mNoPixelsInMM ' (0.254) mm

            ' Margins
            If mShowMargins Then
                Dim R As Rectangle
                R = Rectangle.FromLTRB(pts(1).X, pts(1).Y, pts(0).X, pts(0).Y)
                hDc.DrawRectangle(Pens.Black, R)
            End If

            ' Folding Marks
            If mShowFoldingMark Then
                Dim i As Integer
                ' Vertical 
                i = 1
                ' Short ticks 5 mm long, at the current scale, are drawn inward from the bottom
                ' and top margin lines, stepping left from the right margin by the folding-mark
                ' width. The check before drawing stops at or past the left margin: with margins
                ' 100 and width 200, marks fall at 527, 327 and 127, and 73 ends the loop.
                Do
                    pts(2).X = pts(0).X - i * mFoldingMark.Width * 0.254 * mNoPixelsInMM ' (0.254) mm
                    pts(2).Y = pts(0).Y
                    pts(3).X = pts(0).X - i * mFoldingMark.Width * 0.254 * mNoPixelsInMM ' (0.254) mm
                    pts(3).Y = pts(0).Y - 5 * mNoPixelsInMM
                    If (pts(2).X <= pts(1).X) Then Exit Do ' End
                    hDc.DrawLine(Pens.Black, pts(2).X, pts(2).Y, pts(3).X, pts(3).Y)

                    pts(2).Y = pts(1).Y
                    pts(3).Y = pts(1).Y + 5 * mNoPixelsInMM
                    hDc.DrawLine(Pens.Black, pts(2).X, pts(2).Y, pts(3).X, pts(3).Y)

                    i = i + 1
                Loop While (pts(2).X > pts(1).X)

                ' Horizontal
                i = 1
                ' The same stepping runs upward from the bottom margin by the folding-mark height,
                ' drawing ticks inward from the right and left margin lines until the top margin
                ' is reached.
                Do
                    pts(2).X = pts(0).X
                    pts(2).Y = pts(0).Y - i * mFoldingMark.Height * 0.254 * mNoPixelsInMM ' (0.254) mm
                    pts(3).X = pts(0).X - 5 * mNoPixelsInMM
                    pts(3).Y = pts(0).Y - i * mFoldingMark.Height * 0.254 * mNoPixelsInMM ' (0.254) mm
                    If (pts(2).Y <= pts(1).Y) Then Exit Do ' End
                    hDc.DrawLine(Pens.Black, pts(2).X, pts(2).Y, pts(3).X, pts(3).Y)

                    pts(2).X = pts(1).X
                    pts(3).X = pts(1).X + 5 * mNoPixelsInMM
                    hDc.DrawLine(Pens.Black, pts(2).X, pts(2).Y, pts(3).X, pts(3).Y)

                    i = i + 1
                Loop While (pts(2).Y > pts(1).Y)
            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdReportLayout:DrawMarginsAndFoldingMarks", ex, "", "unEd")
        End Try

    End Sub

End Class
