' Edits one report layout in a form that combines a drawing canvas (picPic), an owner-drawn list
' of the layout's objects and a property grid. Redraw paints the layout into the offscreen bitmap
' MyBmp, and Paint copies that bitmap to the canvas, while mouse drags draw temporary red
' rectangles and pan previews straight onto the canvas over it. Mouse handling is a small state
' machine. Toolbar buttons or a hit test set MouseAction, MouseDown and MouseMove shape the
' rectangle held in MovePoints, and MouseUp hands the result to the layout as an insert, move,
' resize or pan offset, then returns to mmFree and redraws. Selection is kept in step between
' canvas, list and layout through GetSelected, SetSelected and the list's SelectedIndexChanged,
' which also fills the property grid.
Imports sellaTia.TypeLib

Friend Class unEdFrmLayout
    Private Enum enumLayoutMouseMove
        mmFree = 0
        mmZoomIn = 1
        mmObject = 2
        mmObjectVertex = 3
        mmInsert = 4
    End Enum

#Region "deklarace"

    ''' <summary>
    ''' The layout being edited, taken from objReportLayouts by the ReportLayoutName setter; it is
    ''' declared WithEvents so that its PleaseRedraw event refreshes this form.
    ''' </summary>
    Private WithEvents _mReportLayout As unEdReportLayout = Nothing

    ''' <summary>
    ''' Offscreen picture of the layout: Redraw paints into it, Paint copies it to picPic, and drag
    ''' feedback repaints it first to wipe out the previous rubber-band rectangle.
    ''' </summary>
    Private MyBmp As Bitmap
    ''' <summary>
    ''' Slots 0 to 3 are the corners of the rectangle being edited, kept as top-left, top-right,
    ''' bottom-right, bottom-left, so corner 1 shares Y with 0 and X with 2, and corner 3 shares X
    ''' with 0 and Y with 2. Slot 4 is the anchor where the current drag started, and move and pan
    ''' offsets are measured from it.
    ''' </summary>
    Private MovePoints(4) As Point
    ''' <summary>
    ''' Gesture in progress: toolbar insert buttons set mmInsert, WhatIsGoingToBeSelected sets
    ''' mmObject or mmObjectVertex, and MouseUp, Escape and the escape button return it to mmFree.
    ''' </summary>
    Private MouseAction As enumLayoutMouseMove
    ''' <summary>
    ''' Object type handed to InsertLayoutObject when an insert rectangle is released; it is Empty
    ''' when no insert tool is chosen.
    ''' </summary>
    Private InsertAction As unEdDeclare.enumLayoutObjectType
    ''' <summary>
    ''' Which MovePoints corner follows the mouse during a vertex drag or an insert, or -1 when no
    ''' corner is grabbed.
    ''' </summary>
    Private SelectedIndex As Integer
    Private hlp As HelpProvider

    ''' <summary>
    ''' Property bag filled by the selected layout object's FillPropertyBag and shown as the
    ''' property grid's selected object.
    ''' </summary>
    Private pb As unEdPropertyBag

#End Region

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' Together with AllPaintingInWmPaint, makes the form paint through a buffer to cut
        ' flicker.
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)

        Call SetHelpNavigatorAttributes(hlp, Me)
    End Sub

#Region "ostatní uživatelské a pomocné funkce procedury"

    ''' <summary>
    ''' Get needs a layout to be assigned already. Set ignores an empty name or one missing from
    ''' objReportLayouts and keeps the current layout. On a match it switches layouts, retitles the
    ''' form, rebuilds the list and zooms the drawing to fit the canvas.
    ''' </summary>
    Public Property ReportLayoutName() As String


        Get
            Return Me._mReportLayout.Name
        End Get
        Set(ByVal Value As String)
            If Value.Length > 0 Then
                If objReportLayouts.ContainsKey(Value) Then
                    Me._mReportLayout = objReportLayouts.Item(Value)
                    ' The localized title template receives the layout name as its format
                    ' argument.
                    Me.Text = String.Format(UpdateLanguageOfItem("unEdFrmLayoutEdit.Text"), Me._mReportLayout.Name)

                    ' The list is rebuilt before drawing so that its selection follows the
                    ' objects' mSelected flags.
                    Call RefreshListFromListOfLayoutObject()
                    Call Me.Redraw(True)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Re-localizes every control, then reapplies the title with the layout name; that second step
    ''' needs a layout and is skipped without one.
    ''' </summary>
    Friend Sub UpdateFullFormLanguage()
        Call UpdateLanguageOfForm(Me, True)
        If Not Me._mReportLayout Is Nothing Then Me.Text = String.Format(UpdateLanguageOfItem("unEdFrmLayoutEdit.Text"), Me._mReportLayout.Name)
    End Sub

#End Region

#Region "události formu a nastavení"

    ''' <summary>
    ''' MyBmp is created here, and every Redraw, Paint and drag preview draws through it.
    ''' </summary>
    Private Sub unEdFrmLayout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '`Vytvoøí nový objekt bitmap pro kreslení
        Call UpdateFullFormLanguage()

        ' Get a Bitmap as large as the physical screen
        Dim Bounds As Rectangle = My.Computer.Screen.Bounds
        ' Sizing the bitmap to the screen rather than to picPic lets the canvas grow with the form
        ' without reallocating it. Paint and GetImage copy the bitmap from the origin, so only its
        ' top-left part shows.
        MyBmp = New Bitmap(Bounds.Width, Bounds.Height)

        ' Starts idle, with no insert tool and no grabbed corner.
        MouseAction = enumLayoutMouseMove.mmFree
        InsertAction = unEdDeclare.enumLayoutObjectType.Empty
        SelectedIndex = -1 ' neznamena -> nic zachyceno

        ' Enables the Shift-drag reordering that lstList_MouseDown starts and lstList_DragDrop
        ' finishes.
        lstList.AllowDrop = True
 
    End Sub

    ''' <summary>
    ''' Zoom-to-fit uses picPic's current width and height, so repeating it once the form is on
    ''' screen fits the layout to the size actually shown.
    ''' </summary>
    Private Sub unEdFrmLayout_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            If Not Me._mReportLayout Is Nothing Then
                Call RefreshListFromListOfLayoutObject()
                Call Me.Redraw(True)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:unEdFrmLayout_Shown", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the form's keys to the canvas handler, so Enter, Escape and Delete act the same
    ''' wherever the key event arrives.
    ''' </summary>
    Private Sub unEdFrmLayout_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Call Me.picPic_PreviewKeyDown(sender, New PreviewKeyDownEventArgs(e.KeyData))
    End Sub

    ''' <summary>
    ''' Stretches the split container over the form, keeping 30 pixels below it and 18 pixels of
    ''' width in reserve. It then redraws without zoom-to-fit, so the layout keeps its current zoom.
    ''' </summary>
    Private Sub unEdFrmLayout_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            scSplit.Height = Me.Height - scSplit.Top - 30
            scSplit.Width = Me.Width - 18


            If Not Me._mReportLayout Is Nothing Then
                Call Me.Redraw()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:unEdFrmLayout_Resize", ex, "", "unEd")
        End Try
    End Sub

#End Region

#Region "kreslící okno - picPic"

    ''' <summary>
    ''' Focusing the canvas on hover sends wheel and key events to it without a click.
    ''' </summary>
    Private Sub picPic_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPic.MouseHover
        picPic.Focus()
        picPic.Invalidate()
    End Sub

    ''' <summary>
    ''' The middle button starts a pan at the press point. The left button either starts an insert
    ''' rectangle or tries to pick the object under the cursor. Picking relies on IsSelected loading
    ''' the hit object's corners into MovePoints, which WhatIsGoingToBeSelected then uses to choose
    ''' between moving the whole object and dragging one corner.
    ''' </summary>
    Private Sub picPic_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseDown
        Dim intRetv As Integer
        Try
            If e.Button = Windows.Forms.MouseButtons.Middle Then
                ' Anchor for the pan; MouseMove and MouseUp measure the offset from here.
                MovePoints(4) = e.Location
                picPic.Cursor = Cursors.Hand

            ElseIf e.Button = Windows.Forms.MouseButtons.Left Then


                ' In insert mode all four corners start at the click, e.g. a press at (100, 50)
                ' makes every corner (100, 50). SelectedIndex 2 then makes the bottom-right corner
                ' follow the mouse, so the rectangle grows as it is dragged.
                If MouseAction = enumLayoutMouseMove.mmInsert Then
                    ' jsme ve stavu vkládání  mmInsert

                    MovePoints(0) = e.Location
                    MovePoints(2) = e.Location
                    MovePoints(1).X = MovePoints(2).X
                    MovePoints(1).Y = MovePoints(0).Y
                    MovePoints(3).X = MovePoints(0).X
                    MovePoints(3).Y = MovePoints(2).Y
                    SelectedIndex = 2

                ElseIf _mReportLayout.IsSelected(e.Location, MovePoints) Then ' starý název IsStartPointInPolygon
                    '`kursor je v polygonu
                    Call Me.Redraw

                    '`1. nastavi jestli je nebo neni vybrano
                    Call WhatIsGoingToBeSelected(e.Location)

                    ' GetSelected gives the selected object's index or -1. Copying it into the
                    ' list raises SelectedIndexChanged, which marks the object and fills the
                    ' property grid.
                    intRetv = _mReportLayout.GetSelected()
                    ' nechci nic delat, polygon je nově oznaèen jako vybraný
                    If intRetv > -1 Then
                        Me.lstList.SelectedIndex = intRetv
                    End If
                Else
                    ' Clicking empty canvas clears the list selection, and SelectedIndexChanged
                    ' then empties the property grid. SetSelected is not called for -1, so the
                    ' layout's own selection is not cleared here.
                    Me.lstList.SelectedIndex = -1
                End If


            End If


        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:picDraw_MouseDown", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Gives live feedback only; nothing changes in the layout until MouseUp. With no button held
    ''' it just sets the hover cursor, passing False so MouseAction is left alone. With the middle
    ''' button it paints MyBmp shifted by the drag offset as a pan preview. With the left button it
    ''' repaints MyBmp to erase the last rectangle and draws the new one in red.
    ''' </summary>
    Private Sub picPic_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseMove
        Try
            picPic.Focus()
            If e.Button = Windows.Forms.MouseButtons.None Then
                '`Pokud není stisknuté žádné tlaèítko myši
                If Me.lstList.SelectedIndex > -1 Then
                    Call WhatIsGoingToBeSelected(e.Location, False)
                End If

            ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
                '`Probíhá pohyb myši se stisknutým prostøedním tlaèítkem


                '`Kopírovaní bitmapy z objektu MyBmp na picPic
                Dim destrect As Rectangle = Rectangle.FromLTRB(0, 0, MyBmp.Width, MyBmp.Height)
                ' Offset from the anchor set in MouseDown, e.g. anchor (300, 200) and mouse (320,
                ' 190) shift the picture by (20, -10).
                destrect.Offset(CInt(e.X - MovePoints(4).X), CInt(e.Y - MovePoints(4).Y))
                Using gPan As Graphics = picPic.CreateGraphics()
                    gPan.DrawImage(MyBmp, destrect)
                End Using

            ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                '`Probíhá pohyb myši se stisknutým levým tlaèítkem


                ' zasahuji jen do objektu
                If MouseAction = enumLayoutMouseMove.mmObject OrElse _
                   MouseAction = enumLayoutMouseMove.mmObjectVertex OrElse _
                   MouseAction = enumLayoutMouseMove.mmInsert Then
                    Using g As Graphics = picPic.CreateGraphics()
                        Dim destrect As Rectangle = Rectangle.FromLTRB(0, 0, MyBmp.Width, MyBmp.Height)


                        ' Repaints the clean bitmap over the canvas, erasing the rectangle drawn
                        ' on the previous move.
                        g.DrawImage(MyBmp, destrect) 'vymaze starou

                        ' A move keeps MovePoints as they are and only draws corners 0 and 2
                        ' shifted by the drag offset; MouseUp applies the same offset to the
                        ' stored corners.
                        If MouseAction = enumLayoutMouseMove.mmObject Then

                            ' kresli jen tyky
                            destrect = System.Drawing.Rectangle.FromLTRB(MovePoints(0).X, _
                                                                         MovePoints(0).Y, _
                                                                         MovePoints(2).X, _
                                                                         MovePoints(2).Y)
                            destrect.Offset(CInt(e.X - MovePoints(4).X), CInt(e.Y - MovePoints(4).Y))

                        ElseIf MouseAction = enumLayoutMouseMove.mmObjectVertex OrElse _
                               MouseAction = enumLayoutMouseMove.mmInsert Then

                            ' The grabbed corner follows the mouse, and each neighbour copies one
                            ' coordinate from it so the four points stay an axis-aligned
                            ' rectangle. For example, corner 0 dragged to (40, 30) sets corner 1's
                            ' Y to 30 and corner 3's X to 40, leaving the opposite corner 2
                            ' untouched.
                            MovePoints(Me.SelectedIndex) = e.Location
                            '`Pokud je pozice vrcholový bod tak se updatujou jeho sousedi
                            Select Case SelectedIndex
                                Case 0
                                    MovePoints(1).Y = MovePoints(0).Y
                                    MovePoints(3).X = MovePoints(0).X
                                Case 1
                                    MovePoints(0).Y = MovePoints(1).Y
                                    MovePoints(2).X = MovePoints(1).X
                                Case 2
                                    MovePoints(3).Y = MovePoints(2).Y
                                    MovePoints(1).X = MovePoints(2).X
                                Case 3
                                    MovePoints(2).Y = MovePoints(3).Y
                                    MovePoints(0).X = MovePoints(3).X
                            End Select

                            ' The preview is built from corners 0 and 2 only, because the other
                            ' two are derived from them.
                            destrect = System.Drawing.Rectangle.FromLTRB(MovePoints(0).X, _
                                                                        MovePoints(0).Y, _
                                                                        MovePoints(2).X, _
                                                                        MovePoints(2).Y)

                        End If
                        g.DrawRectangle(Pens.Red, destrect)
                    End Using
                End If

            End If


        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:picDraw_MouseMove", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Commits the gesture to the layout. The middle button passes the pan offset to MoveOffset.
    ''' The left button either inserts a new object from MovePoints or updates the selected object's
    ''' shape. Afterwards the form returns to mmFree, restores the cursor and redraws, so an insert
    ''' tool covers one rectangle and must be chosen again for the next one.
    ''' </summary>
    Private Sub picPic_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseUp
        Dim intTempValue As Integer
        Dim LastCount As Integer

        Try
            If Not Me._mReportLayout Is Nothing Then

                If e.Button = Windows.Forms.MouseButtons.Middle Then
                    picPic.Cursor = Cursors.Default
                    ' reset kurzoru
                    'Updatovat ktuálni objekt, tzn pokud bude posunovaný, bude provedena translace o tento posun.
                    Call _mReportLayout.MoveOffset(e.X - MovePoints(4).X, e.Y - MovePoints(4).Y)

                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then

                    ' Insert mode: MovePoints go in as dragged, without the reordering that a
                    ' resize applies.
                    If MouseAction = enumLayoutMouseMove.mmInsert Then

                        '0 - je ve stavu vkládání  mmInsert

                        LastCount = _mReportLayout.ListOfLayoutObjects.Count

                        'nastaví stav kurzoru na wait
                        picPic.Cursor = Cursors.WaitCursor

                        '`vlastní vložení objektu                          
                        Call _mReportLayout.InsertLayoutObject(MovePoints, Me.InsertAction)

                        ' The object count before and after InsertLayoutObject shows whether the
                        ' layout accepted the rectangle. If it grew, the new object is taken to be
                        ' at index LastCount, e.g. 3 objects before and 4 after select index 3,
                        ' and the list is rebuilt to show it.
                        If LastCount < _mReportLayout.ListOfLayoutObjects.Count Then
                            Call _mReportLayout.SetSelected(LastCount)
                            Call RefreshListFromListOfLayoutObject()
                        End If

                    ElseIf MouseAction = enumLayoutMouseMove.mmObject OrElse _
                           MouseAction = enumLayoutMouseMove.mmObjectVertex Then
                        ' jsme ve stavu editace objektu pohyb nebo zmìna velikosti 

                        If MouseAction = enumLayoutMouseMove.mmObject Then
                            'jde o posun
                            For i As Integer = 0 To 3
                                ' Move: every corner shifts by the offset from the anchor, e.g.
                                ' anchor (50, 50) and release at (70, 45) add 20 to each X and
                                ' subtract 5 from each Y.
                                MovePoints(i).X += CInt(e.X - MovePoints(4).X)
                                MovePoints(i).Y += CInt(e.Y - MovePoints(4).Y)
                            Next


                        ElseIf MouseAction = enumLayoutMouseMove.mmObjectVertex Then
                            'jde o zmenu velikosti a prehozeni podle osy x (vek-index 2 --> 0 ) kvuli konzistenci bodu
                            '2 muze byt mensi
                            If MovePoints(2).X < MovePoints(0).X Then
                                ' Resize: a corner may have been dragged past its opposite, so X
                                ' and then Y of corners 0 and 2 are swapped where needed to make 0
                                ' the minimum and 2 the maximum. For example, X0 = 200 and X2 =
                                ' 120 become X0 = 120 and X2 = 200.
                                intTempValue = MovePoints(2).X
                                MovePoints(2).X = MovePoints(0).X
                                MovePoints(0).X = intTempValue
                            End If

                            '2 muze byt mensi
                            If MovePoints(2).Y < MovePoints(0).Y Then
                                intTempValue = MovePoints(2).Y
                                MovePoints(2).Y = MovePoints(0).Y
                                MovePoints(0).Y = intTempValue
                            End If

                            ' Corners 1 and 3 are rebuilt from the normalized corners 0 and 2, so
                            ' all four again run top-left, top-right, bottom-right, bottom-left.
                            MovePoints(1).X = MovePoints(2).X
                            MovePoints(1).Y = MovePoints(0).Y
                            MovePoints(3).X = MovePoints(0).X
                            MovePoints(3).Y = MovePoints(2).Y

                        End If

                        picPic.Cursor = Cursors.Default

                        '`vlastní zmìna prechodu atp vysledného objektu.            
                        Call _mReportLayout.UpdateShapeOfSelectedLayoutObject(MovePoints)

                    End If
                End If
            End If

            ' Leaves insert or edit mode after every release. InsertAction keeps its type, but it
            ' is read only while MouseAction is mmInsert.
            MouseAction = enumLayoutMouseMove.mmFree

            picPic.Cursor = Cursors.Default
            ' reset zoom all of plan
            Call Me.Redraw()

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:picDraw_MouseUp", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' The layout handles the wheel itself; the form only redraws afterwards with whatever view the
    ''' layout now holds.
    ''' </summary>
    Private Sub picPic_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseWheel
        Try
            If Not Me._mReportLayout Is Nothing Then
                Me._mReportLayout.MouseWheel(sender, e)
                Call Me.Redraw()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:picDraw_MouseWheel", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Enter redraws with zoom-to-fit, Escape drops a pending insert tool and its cursor, and
    ''' Delete removes the layout's selected object and rebuilds the list and drawing. Other keys
    ''' are ignored.
    ''' </summary>
    Private Sub picPic_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles picPic.PreviewKeyDown
        '`Èást kurzorové šipky
        Try
            If e.KeyCode = Keys.Enter Then
                '`Enter
                Call Me.Redraw(True)

            ElseIf e.KeyCode = Keys.Escape Then
                'escape
                MouseAction = enumLayoutMouseMove.mmFree
                InsertAction = unEdDeclare.enumLayoutObjectType.Empty
                picPic.Cursor = Cursors.Default

            ElseIf e.KeyCode = Keys.Delete Then
                ' delete
                If Not Me._mReportLayout Is Nothing Then
                    Call _mReportLayout.DeleteSelectedLayoutObject()
                    Call RefreshListFromListOfLayoutObject()
                    Call Me.Redraw()
                End If

            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:picPic_PreviewKeyDown", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the offscreen bitmap at the canvas origin; because MyBmp is screen-sized, anything
    ''' beyond picPic is clipped.
    ''' </summary>
    Private Sub picPic_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picPic.Paint
        Try
            'Copy the contents of the offscreen bitmap to the form
            Dim destrect As Rectangle = Rectangle.FromLTRB(0, 0, MyBmp.Width, MyBmp.Height)
            e.Graphics.DrawImage(Me.MyBmp, destrect)

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:picDraw_Paint", ex, "", "unEd")
        End Try
    End Sub

#End Region

#Region "property grid"

    ''' <summary>
    ''' The edited value goes to the object at the list's selected index, which matches the layout's
    ''' order because list items are just indexes. The grid and the drawing are then refreshed.
    ''' </summary>
    Private Sub propGrid_PropertyValueChanged(ByVal s As Object, _
                                              ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles propGrid.PropertyValueChanged

        Call Me._mReportLayout.ListOfLayoutObjects(Me.lstList.SelectedIndex).SetPropertyValue(e)
        propGrid.Refresh()

        Call Me.Redraw()
    End Sub

#End Region

#Region "listbox: list"

    Private Sub lstList_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstList.DragOver
        ' Accepts every drag over the list as a move.
        e.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' Reorders layout objects. The drop point arrives in screen coordinates and is converted to
    ''' list coordinates, and a drop below the last item gives IndexFromPoint -1, which moves the
    ''' object to the end. Removing before inserting shifts later indexes: with four objects, moving
    ''' index 1 to index 3 removes it, leaving three, then inserts at 3, which appends it. The list
    ''' items themselves need no moving, because they are only index strings.
    ''' </summary>
    Private Sub lstList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstList.DragDrop
        Dim p As Point = lstList.PointToClient(New Point(e.X, e.Y))
        Dim newLocation As Integer
        newLocation = lstList.IndexFromPoint(p)
        ' A drop on the already selected item changes nothing.
        If lstList.SelectedIndex <> newLocation Then
            If newLocation < 0 Then
                newLocation = Me._mReportLayout.ListOfLayoutObjects.Count - 1
            End If

            Dim obj As unEdLayoutObject = Me._mReportLayout.ListOfLayoutObjects.Item(lstList.SelectedIndex)
            Me._mReportLayout.ListOfLayoutObjects.RemoveAt(lstList.SelectedIndex)
            Me._mReportLayout.ListOfLayoutObjects.Insert(newLocation, obj)
            ' Setting the index raises SelectedIndexChanged, which reselects the moved object in
            ' the layout and reloads the grid.
            Me.lstList.SelectedIndex = newLocation
            Me.lstList.Refresh()

            Call Me.Redraw()
        End If
    End Sub

    ''' <summary>
    ''' Shift plus the left button on a selected item starts the drag that lstList_DragDrop
    ''' completes; a plain click only changes the selection.
    ''' </summary>
    Private Sub lstList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstList.MouseDown
        'Implement MouseDown to start the drag operation...
        Try
            If Me.lstList.SelectedIndex >= 0 Then
                If e.Button = Windows.Forms.MouseButtons.Left AndAlso My.Computer.Keyboard.ShiftKeyDown Then
                    Me.lstList.DoDragDrop(lstList.SelectedItem, DragDropEffects.Move)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:lstList_MouseDown", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Focusing on hover lets Delete reach the list's key handler.
    ''' </summary>
    Private Sub lstList_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstList.MouseHover
        lstList.Focus()
        lstList.Invalidate()
    End Sub

    ''' <summary>
    ''' Mirrors the list selection into the layout. SetSelected marks the object, its properties are
    ''' loaded into pb for the grid, and the canvas is redrawn to show the selection. An
    ''' out-of-range index, including -1 after a clear, empties the grid.
    ''' </summary>
    Private Sub lstList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstList.SelectedIndexChanged

        Try
            If Me.lstList.SelectedIndex > -1 AndAlso Me.lstList.SelectedIndex < Me.lstList.Items.Count Then

                Me._mReportLayout.SetSelected(Me.lstList.SelectedIndex)

                Me._mReportLayout.ListOfLayoutObjects.Item(Me.lstList.SelectedIndex).FillPropertyBag(pb, False)
                Me.propGrid.SelectedObject = pb

                'zde je nutné zajistit vybrání objektu 
                lstList.Invalidate()
                Call Me.Redraw()

            Else
                Me.propGrid.SelectedObject = Nothing
            End If


        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:lstList_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Owner-draws one entry, replacing the index string with a localized type label plus the
    ''' object's name next to an icon. The icon is cut from the shared strip hBmpPublic at the
    ''' offset that dBmpPublic lists for the type. Index -1 can arrive, for example with an empty
    ''' list, and draws nothing.
    ''' </summary>
    Private Sub lstList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        Try
            If e.Index < 0 Then Exit Sub
            e.DrawBackground()
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then e.DrawFocusRectangle()

            '`Definování velikosti každého objektu v listu
            Dim rect As RectangleF = e.Bounds
            ' The one-pixel inset keeps the white fill inside the focus rectangle just drawn.
            rect.Inflate(-1, -1)
            e.Graphics.FillRectangle(Brushes.White, rect)

            Dim strName As String = Me._mReportLayout.ListOfLayoutObjects.Item(e.Index).ObjName
            Dim obj As unEdLayoutObject = Me._mReportLayout.ListOfLayoutObjects.Item(e.Index)

            '`Jaký piktogram bude za každým objektem
            Dim pt As Point = dBmpPublic.Item("new")

            ' Empty objects show only the type label. Unknown types use the "unkn" label with the
            ' default "new" icon.
            Select Case obj.Type
                Case enumLayoutObjectType.Empty
                    strName = UpdateLanguageOfItem("names.enumLayoutObjectType.Empty")
                Case enumLayoutObjectType.Plan
                    strName = UpdateLanguageOfItem("names.enumLayoutObjectType.Plan") & strName
                    pt = dBmpPublic.Item("map")
                Case enumLayoutObjectType.ThemaLegend
                    strName = UpdateLanguageOfItem("names.enumLayoutObjectType.ThemaLegend") & strName
                    pt = dBmpPublic.Item("legend")
                Case enumLayoutObjectType.SubTypeLegend
                    strName = UpdateLanguageOfItem("names.enumLayoutObjectType.SubTypeLegend") & strName
                    pt = dBmpPublic.Item("legend")
                Case enumLayoutObjectType.LayoutGrid
                    strName = UpdateLanguageOfItem("names.enumLayoutObjectType.LayoutGrid") & strName
                    pt = dBmpPublic.Item("grid")
                Case enumLayoutObjectType.Text
                    ' Text objects are labelled by their text content, read from the style cast to
                    ' IGraphicObjectTextStyle, instead of by ObjName.
                    strName = UpdateLanguageOfItem("names.enumLayoutObjectType.Text") & CType(Me._mReportLayout.ListOfLayoutObjects.Item(e.Index).Style, IGraphicObjectTextStyle).Text
                    pt = dBmpPublic.Item("annotation")
                Case enumLayoutObjectType.Image
                    strName = UpdateLanguageOfItem("names.enumLayoutObjectType.Image") & strName
                    pt = dBmpPublic.Item("gray1")
                Case enumLayoutObjectType.Document
                    strName = UpdateLanguageOfItem("names.enumLayoutObjectType.Document") & strName
                    pt = dBmpPublic.Item("help")

                Case Else
                    strName = UpdateLanguageOfItem("names.enumLayoutObjectType.unkn") & strName
            End Select

            ' jaky bitmap
            rect = RectangleF.FromLTRB(pt.X - 1, pt.Y, pt.X + 15, +15 + pt.Y)
            ' The source area runs from pt.X - 1 to pt.X + 15 and from pt.Y to pt.Y + 15, so it is
            ' 16 by 15 pixels. It is placed 5 pixels in from the left and centred vertically, e.g.
            ' a 20-pixel item puts the icon's top 2.5 pixels below the item's top.
            e.Graphics.DrawImage(hBmpPublic, e.Bounds.Left + 5, e.Bounds.Top + (e.Bounds.Height - rect.Height) / 2.0F, rect, GraphicsUnit.Pixel)

            ' font 
            Dim fnt As Font = New Font(Me.Font.Name, 9, FontStyle.Regular, GraphicsUnit.Pixel)
            ' The text area starts 25 pixels in, right of the icon, with 2-pixel top and bottom
            ' margins and a 5-pixel right margin. The StringFormat centres the text vertically and
            ' trims overflow with an ellipsis.
            rect = RectangleF.FromLTRB(e.Bounds.Left + 25, _
                                       e.Bounds.Top + 2, _
                                       e.Bounds.Right - 5, _
                                       e.Bounds.Bottom - 2)
            Dim sf As StringFormat = New StringFormat()
            sf.Alignment = StringAlignment.Near
            sf.LineAlignment = StringAlignment.Center
            sf.Trimming = StringTrimming.EllipsisCharacter
            e.Graphics.DrawString(strName, fnt, Brushes.Black, rect, sf)
            sf.Dispose()
            fnt.Dispose()

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:lstList_DrawItem", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Delete in the list does the same as on the canvas: the layout removes its selected object,
    ''' and the list and drawing are rebuilt.
    ''' </summary>
    Private Sub lstList_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles lstList.PreviewKeyDown
        Try
            If e.KeyCode = Keys.Delete Then
                ' delete
                If Not Me._mReportLayout Is Nothing Then
                    Call _mReportLayout.DeleteSelectedLayoutObject()
                    Call RefreshListFromListOfLayoutObject()
                    Call Me.Redraw()
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:lstList_PreviewKeyDown", ex, "", "unEd")
        End Try
    End Sub

#End Region

#Region "custom events - layout"

    ''' <summary>
    ''' Raised by the layout. The title built here uses the form's Name as the language key and
    ''' appends ": " and the layout name, unlike the format template used by the ReportLayoutName
    ''' setter.
    ''' </summary>
    Private Sub _mReportLayout_PleaseRedraw() Handles _mReportLayout.PleaseRedraw
        Me.Text = UpdateLanguageOfItem(Me.Name + ".Text") & ": " & Me._mReportLayout.Name
        Call Me.Redraw()
    End Sub

#End Region

#Region "button click"

    ''' <summary>
    ''' Same reset as Escape on the canvas: leaves insert mode and restores the cursor.
    ''' </summary>
    Private Sub toolLayoutEscape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLayoutEscape.Click
        Try
            MouseAction = enumLayoutMouseMove.mmFree
            InsertAction = unEdDeclare.enumLayoutObjectType.Empty
            picPic.Cursor = Cursors.Default
        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:toolLayoutEscape_Click", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Redraws with zoom-to-fit, like Enter on the canvas.
    ''' </summary>
    Private Sub toolLayoutZoomAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLayoutZoomAll.Click
        Try
            Call Me.Redraw(True)
        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:toolLayoutZoomAll_Click", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Each insert button only arms insert mode. It builds a cursor from the embedded resource
    ''' bytes, and InsertAction records the type that MouseUp passes to InsertLayoutObject once a
    ''' rectangle has been dragged.
    ''' </summary>
    Private Sub toolLayoutInsertMap_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolLayoutInsertMap.Click
        Dim s As IO.MemoryStream

        Try

            '1. vytvoerni obrazu vkladaneho bodu
            s = New IO.MemoryStream(My.Resources.insert_plan)
            picPic.Cursor = New Cursor(s)
            MouseAction = enumLayoutMouseMove.mmInsert
            InsertAction = unEdDeclare.enumLayoutObjectType.Plan

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:toolLayoutInsertMap_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub toolLayoutInsertLegend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLayoutInsertLegend.Click
        Dim s As IO.MemoryStream

        Try

            '1. vytvoerni obrazu vkladaneho bodu
            s = New IO.MemoryStream(My.Resources.insert_legenda)
            picPic.Cursor = New Cursor(s)
            MouseAction = enumLayoutMouseMove.mmInsert
            InsertAction = unEdDeclare.enumLayoutObjectType.ThemaLegend

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:toolLayoutInsertLegend_Click", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' SubTypeLegend shares its cursor resource with ThemaLegend; only InsertAction tells the two
    ''' apart.
    ''' </summary>
    Private Sub toolLayoutInsertSubTypeLegend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolLayoutInsertSubTypeLegend.Click
        Dim s As IO.MemoryStream

        Try

            '1. vytvoerni obrazu vkladaneho bodu
            s = New IO.MemoryStream(My.Resources.insert_legenda)
            picPic.Cursor = New Cursor(s)
            MouseAction = enumLayoutMouseMove.mmInsert
            InsertAction = unEdDeclare.enumLayoutObjectType.SubTypeLegend

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:toolLayoutInsertSubTypeLegend_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub toolLayoutInsertGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLayoutInsertGrid.Click
        Dim s As IO.MemoryStream

        Try

            '1. vytvoerni obrazu vkladaneho bodu
            s = New IO.MemoryStream(My.Resources.insert_grid)
            picPic.Cursor = New Cursor(s)
            MouseAction = enumLayoutMouseMove.mmInsert
            InsertAction = unEdDeclare.enumLayoutObjectType.LayoutGrid

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:toolLayoutInsertLegend_Click", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Documents and images reuse the cursor resource of map insertion.
    ''' </summary>
    Private Sub toolLayoutInsertDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLayoutInsertDoc.Click
        Dim s As IO.MemoryStream

        Try

            '1. vytvoerni obrazu vkladaneho bodu
            s = New IO.MemoryStream(My.Resources.insert_plan)
            picPic.Cursor = New Cursor(s)
            MouseAction = enumLayoutMouseMove.mmInsert
            InsertAction = unEdDeclare.enumLayoutObjectType.Document

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:toolLayoutInsertDoc_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub toolLayoutInsertImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLayoutInsertImage.Click
        Dim s As IO.MemoryStream

        Try

            '1. vytvoerni obrazu vkladaneho bodu
            s = New IO.MemoryStream(My.Resources.insert_plan)
            picPic.Cursor = New Cursor(s)
            MouseAction = enumLayoutMouseMove.mmInsert
            InsertAction = unEdDeclare.enumLayoutObjectType.Image

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:toolLayoutInsertImage_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub toolLayoutInsertText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLayoutInsertText.Click
        Dim s As IO.MemoryStream

        Try

            '1. vytvoerni obrazu vkladaneho bodu
            s = New IO.MemoryStream(My.Resources.insert_text)
            picPic.Cursor = New Cursor(s)
            MouseAction = enumLayoutMouseMove.mmInsert
            InsertAction = unEdDeclare.enumLayoutObjectType.Text

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:toolLayoutInsertText_Click", ex, "", "unEd")
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Paints the layout into MyBmp, optionally after the layout fits its zoom to picPic's size,
    ''' then refreshes picPic so Paint copies the bitmap. Speed-oriented compositing and low
    ''' interpolation are set each time, because a new Graphics starts with default settings. The
    ''' False passed to the layout's Redraw is the spot where PrinterPlotter passes its bPrintPlot.
    ''' </summary>
    Public Overloads Sub Redraw(Optional ByVal zoom_all As Boolean = False)
        Try
            'vytvoøím si graphics z bitmapy
            Using myGraph As Graphics = Graphics.FromImage(Me.MyBmp)
                With myGraph
                    '1) restart graphics
                    myGraph.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
                    myGraph.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed
                    myGraph.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low
                    myGraph.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.Half
                End With

                If zoom_all Then
                    ' Zoom-to-fit must come before drawing so that the objects are drawn at the
                    ' new scale.
                    Call _mReportLayout.SetLayoutZoomMax(myGraph, picPic.Width, picPic.Height)
                End If

                '2) kresleni vsech objektu
                Call _mReportLayout.Redraw(myGraph, picPic.Width, picPic.Height, False)
            End Using


            ' picPic is refreshed itself: under Mono Me.Refresh repaints only the form's direct children.
            picPic.Refresh()


        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmLayout:Redraw", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Draws the layout onto the caller's Graphics at the given pixel size instead of into MyBmp,
    ''' passing bPrintPlot where the screen Redraw passes False.
    ''' </summary>
    Public Sub PrinterPlotter(ByVal ptMargins As Point, ByVal px_width As Integer, ByVal px_height As Integer, ByVal hDc As Graphics, Optional ByVal DemandedScale As Integer = 0, Optional ByVal bPrintPlot As Boolean = False)
        Try


            Call _mReportLayout.Redraw(hDc, px_width, px_height, bPrintPlot)


        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:PrinterPlotter", ex, "", "unEd")
        End Try
    End Sub

#Region "volané a nadbytecne funkce"

    ''' <summary>
    ''' Returns a copy of the visible canvas: a bitmap of picPic's size with MyBmp drawn at the
    ''' origin, so anything past the canvas edge is cut off. If creating the bitmap throws, the
    ''' error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetImage() As Image
        Dim map As Bitmap = Nothing

        Try
            'Kreslení
            map = New Bitmap(picPic.Width, picPic.Height)
            Dim gObrazu As Graphics = Graphics.FromImage(map)
            Dim destrect As Rectangle = Rectangle.FromLTRB(0, 0, MyBmp.Width, MyBmp.Height)
            Call gObrazu.DrawImage(MyBmp, destrect)
            Call gObrazu.Dispose()

        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:GetImage", ex, "", "unEd")
        End Try

        Return map
    End Function

    ''' <summary>
    ''' Classifies a point against the rectangle in MovePoints and sets the cursor to match. A point
    ''' within 5 pixels of a corner grabs that corner, other points inside move the whole object,
    ''' and the left and right edge strips between corners do nothing. For the rectangle (100, 50)
    ''' to (200, 150), (103, 52) grabs corner 0, (197, 148) grabs corner 2, (150, 100) starts a move
    ''' and (103, 100) only resets the cursor. With select_vertex False, MouseAction is untouched,
    ''' so hovering changes only the cursor. The point also becomes the drag anchor in slot 4.
    ''' </summary>
    Private Sub WhatIsGoingToBeSelected(ByVal location As Point, Optional ByVal select_vertex As Boolean = True)

        Try

            ' Reset first so that a point grabbing no corner leaves no corner selected.
            SelectedIndex = -1 ' neznamena -> nic zachyceno

            ' nastaveni momentalce pozice kursoru
            MovePoints(4) = location

            ' The point must lie strictly inside, so the border itself counts as outside. Only
            ' corners 0, 1 and 2 are compared, relying on the top-left, top-right, bottom-right
            ' order of MovePoints.
            If location.X > MovePoints(0).X AndAlso location.X < MovePoints(1).X AndAlso _
               location.Y > MovePoints(0).Y AndAlso location.Y < MovePoints(2).Y Then
                '  v okoli 5 pixelu kolem jestli je uchopen
                '`5 pixelu kolem
                If location.X < MovePoints(0).X + 5 Then
                    If location.Y < MovePoints(0).Y + 5 Then
                        '`Left upper corner
                        If select_vertex Then
                            MouseAction = enumLayoutMouseMove.mmObjectVertex
                            SelectedIndex = 0
                        End If
                        picPic.Cursor = Cursors.SizeNWSE
                    ElseIf MovePoints(3).Y - 5 < location.Y Then
                        '`Left down corner
                        If select_vertex Then
                            MouseAction = enumLayoutMouseMove.mmObjectVertex
                            SelectedIndex = 3
                        End If
                        picPic.Cursor = Cursors.SizeNESW
                    Else
                        'Left side
                        picPic.Cursor = Cursors.Default
                    End If
                ElseIf MovePoints(1).X - 5 < location.X Then
                    If location.Y < MovePoints(1).Y + 5 Then
                        '`Right upper corner 
                        If select_vertex Then
                            MouseAction = enumLayoutMouseMove.mmObjectVertex
                            SelectedIndex = 1
                        End If
                        picPic.Cursor = Cursors.SizeNESW
                    ElseIf MovePoints(2).Y - 5 < location.Y Then
                        '`Right down corner
                        If select_vertex Then
                            MouseAction = enumLayoutMouseMove.mmObjectVertex
                            SelectedIndex = 2
                        End If
                        picPic.Cursor = Cursors.SizeNWSE
                    Else
                        'Right side
                        picPic.Cursor = Cursors.Default
                    End If
                Else
                    'Uvnitø polygon
                    If select_vertex Then
                        MouseAction = enumLayoutMouseMove.mmObject
                        picPic.Cursor = Cursors.SizeAll
                    Else
                        picPic.Cursor = Cursors.Default
                    End If
                End If
            Else
                'Mimo polygon
                picPic.Cursor = Cursors.Default
            End If


        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:WhatIsGoingToBeSelected", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the layout's objects, adding each index as a string because
    ''' lstList_DrawItem draws the real labels. An object flagged mSelected becomes the list
    ''' selection, which raises SelectedIndexChanged and loads the property grid. If several objects
    ''' are flagged, the last one wins; an empty layout leaves an empty list.
    ''' </summary>
    Private Sub RefreshListFromListOfLayoutObject()

        Dim intI As Integer
        Dim intMax As Integer

        Try
            lstList.Items.Clear()

            intMax = Me._mReportLayout.ListOfLayoutObjects.Count - 1

            For intI = 0 To intMax

                lstList.Items.Add(CStr(intI))

                If _mReportLayout.ListOfLayoutObjects.Item(intI).mSelected Then
                    lstList.SelectedIndex = intI
                End If

            Next intI


        Catch ex As Exception
            GlobalWriteError("unEdFrmLayout:RefreshListFromListOfLayoutObject", ex, "", "unEd")
        End Try


    End Sub

#End Region


End Class
