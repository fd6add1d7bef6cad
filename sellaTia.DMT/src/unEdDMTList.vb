' Shows a list of names in an owner-drawn list box and lets the user confirm or cancel.
' ListByNames fills it before display, forcing single selection and preselecting the first name.
' The draw handler paints each row with alternating backgrounds and a dot on the selection.
' Loading and drawing errors go to GlobalWriteError instead of propagating.
Imports System.Drawing
Imports System.Windows.Forms

Imports sellaTia

Friend Class unEdDMTList

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Hiding instead of closing keeps the form and its selection readable by the caller after
        ' an OK result.
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lstList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        If e.Index > -1 Then
            Try
                e.DrawBackground()

                Dim boundsRect As RectangleF = e.Bounds
                boundsRect.Inflate(-1, -1)

                ' The remainder is read as a Boolean, so index 1 gets white and indexes 0 and 2
                ' get light gray.
                If e.Index Mod 2 Then
                    e.Graphics.FillRectangle(Brushes.White, boundsRect)
                Else
                    e.Graphics.FillRectangle(Brushes.LightGray, boundsRect)
                End If

                Dim buf As String = lstList.Items(e.Index).ToString
                Dim midHeight As Single = (e.Bounds.Top + e.Bounds.Bottom) / 2

                If buf.Length > 0 Then
                    Dim szText As SizeF = e.Graphics.MeasureString(buf, Me.Font)
                    ' The text starts 10 px in, leaving room for the selection dot, and is centred
                    ' on the row: bounds 20 to 36 give midHeight 28.
                    boundsRect = RectangleF.FromLTRB(e.Bounds.Left + 10, midHeight - (szText.Height / 2), e.Bounds.Right - 5, midHeight + (szText.Height / 2))

                    If e.Index = lstList.TopIndex Then
                        boundsRect.Width = boundsRect.Width - 20
                    End If

                    Using drawFormat As New StringFormat With {.Trimming = StringTrimming.EllipsisCharacter}
                        e.Graphics.DrawString(buf, Me.Font, Brushes.Black, boundsRect, drawFormat)
                    End Using
                End If

                If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                    e.DrawFocusRectangle()
                End If

                If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                    e.Graphics.FillEllipse(Brushes.DarkBlue, e.Bounds.Left + 4, midHeight - 2, 4, 4)
                    e.Graphics.DrawEllipse(Pens.DarkBlue, e.Bounds.Left + 4, midHeight - 2, 4, 4)
                End If

            Catch ex As Exception
                GlobalWriteError("unEdFrmList:lstList_DrawItem", ex, "")
            End Try
        End If
    End Sub

    Public Sub ListByNames(ByVal list_of_names As List(Of String))
        Try
            Me.lstList.SelectionMode = SelectionMode.One
            Me.lstList.Items.Clear()

            With Me.lstList.Items
                For i As Integer = 0 To list_of_names.Count - 1
                    .Add(list_of_names.Item(i))
                Next
            End With

            If Me.lstList.Items.Count > 0 Then
                ' Preselecting index 0 means OK without a click still yields the first name; an
                ' empty list leaves nothing selected.
                Me.lstList.SelectedIndex = 0
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDMTList:ListAllFeatureTypes", ex, "")
        End Try
    End Sub
End Class
