''' <summary>
''' A pick-list dialog that shows strings and returns the ones the user selected. Callers fill it
''' either with ListAllFeatureTables, which forces multi-select and writes one line per geometry
''' column as shape type, table name and description, or with ListString_Init followed by
''' ListString_AddValue calls. After OK, GetListOfSelectedItems reads the selection back. Rows are
''' owner-drawn with alternating shading, ellipsis trimming and a small dot marking selected rows.
''' </summary>
Friend Class unEdImportList

    Public string_list As List(Of String)

    Private Sub unEdImportList_Load(ByVal sender As Object, _
                                    ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles cmdOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
        ' Hides instead of closing, so the list and its selection stay available for
        ' GetListOfSelectedItems after the dialog returns.
        Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub lstList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        ' A negative index is skipped, so nothing is drawn for it.
        If e.Index >= 0 Then
            Try
                e.DrawBackground()
                Dim rct As RectangleF = e.Bounds
                rct.Inflate(-1, -1)
                ' The remainder converts to Boolean, so odd rows are white and even rows light
                ' gray; index 0 is gray and index 1 is white.
                If (e.Index Mod 2) Then
                    e.Graphics.FillRectangle(Brushes.White, rct)
                Else
                    e.Graphics.FillRectangle(Brushes.LightGray, rct)
                End If

                Dim lbxText As String = lstList.Items(e.Index).ToString
                ' The vertical centre of the row; the text rectangle and the selection dot are
                ' both centred on it.
                Dim y As Single = (e.Bounds.Top + e.Bounds.Bottom) / 2.0
                If lbxText.Length > 0 Then
                    Dim sz As SizeF = e.Graphics.MeasureString(lbxText, Me.Font)
                    ' The text starts 10 px in from the left, leaving room for the 4 px dot drawn
                    ' at left+4.
                    Dim stringRect As RectangleF = RectangleF.FromLTRB(e.Bounds.Left + 10, _
                                                                       y - sz.Height / 2, _
                                                                       e.Bounds.Right - 5, _
                                                                       y + sz.Height / 2)
                    ' The row at TopIndex loses a further 20 px of text width, so longer text
                    ' there is trimmed sooner.
                    If (e.Index = lstList.TopIndex) Then
                        stringRect.Width -= 20
                    End If
                    Dim format As StringFormat = New StringFormat()
                    format.Trimming = StringTrimming.EllipsisCharacter
                    e.Graphics.DrawString(lbxText, Me.Font, Brushes.Black, stringRect, format)
                    format.Dispose()

                End If

                If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                    e.DrawFocusRectangle()
                End If

                If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                    ' Draws a 4×4 dot from y-2 to y+2, centred on the row's middle.
                    e.Graphics.FillEllipse(Brushes.DarkBlue, CSng(e.Bounds.Left + 4), CSng(y - 2), 4.0F, 4.0F)
                    e.Graphics.DrawEllipse(Pens.DarkBlue, CSng(e.Bounds.Left + 4), CSng(y - 2), 4.0F, 4.0F)
                End If
            Catch ex As Exception
                GlobalWriteError("unEdImportList:lstList_DrawItem", ex, "")
            End Try
        End If
    End Sub

    Public Sub ListAllFeatureTables(ByVal listGDB_GeomColumns As List(Of GDB_GeomColumns))
        Try
            lstList.SelectionMode = Windows.Forms.SelectionMode.MultiSimple
            lstList.Items.Clear()
            If listGDB_GeomColumns.Count > 0 Then
                For i As Integer = 0 To listGDB_GeomColumns.Count - 1
                    With listGDB_GeomColumns(i)
                        lstList.Items.Add(String.Format("{0}: {1} ({2})", .ShapeType, .TableName, .Description))
                    End With
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportList:ListAllFeatureTables", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Must be called before ListString_AddValue, because it clears any items already in the list.
    ''' </summary>
    Public Sub ListString_Init(ByVal selection_mode As SelectionMode)
        lstList.SelectionMode = selection_mode
        lstList.Items.Clear()
    End Sub

    Public Sub ListString_AddValue(ByVal string_value As String)
        lstList.Items.Add(string_value)
    End Sub

    Public Function GetListOfSelectedItems() As List(Of String)
        ' Returns Nothing rather than an empty list when nothing is selected, so callers must
        ' check for Nothing.
        If lstList.SelectedItems.Count > 0 Then
            Dim localList As New List(Of String)
            ' Walks every item by index, so the result keeps list order rather than click order.
            For i As Integer = 0 To lstList.Items.Count - 1
                If lstList.GetSelected(i) Then
                    localList.Add(lstList.Items(i).ToString)
                End If
            Next
            Return localList
        Else
            Return Nothing
        End If
    End Function

End Class
