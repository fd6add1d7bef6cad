Option Explicit On
''' <summary>
''' Dockable window whose list box lstView can be copied to the clipboard, in whole or by selected
''' item, through the context menu ctxMenuErrorLog.
''' </summary>
Friend Class unEdFrmErrorLog : Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' The context menu is translated in a separate call under the form's name, cast to Control.
    ''' </summary>
    Friend Sub UpdateFullFormLanguage()
        unEdLanguage.UpdateLanguageOfForm(Me, True)
        unEdLanguage.UpdateControl(Me.Name, CType(Me.ctxMenuErrorLog, System.Windows.Forms.Control))
    End Sub
    Private Sub unEdFrmErrorLog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.UpdateFullFormLanguage()
    End Sub
    ''' <summary>
    ''' The menu opens only on a right-click over a non-empty list.
    ''' </summary>
    Private Sub lstView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstView.MouseUp
        If Me.lstView.Items.Count > 0 Then
            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                ' e.Location is relative to lstView, so the menu opens at the mouse pointer.
                Me.ctxMenuErrorLog.Show(Me.lstView, e.Location)
            End If
        End If
    End Sub
    Private Sub ctxMenuCopyAllToClipboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctxMenuCopyAllToClipboard.Click
        If Me.lstView.Items.Count > 0 Then
            Dim sbList As New System.Text.StringBuilder
            Dim k As Integer
            ' Each item is appended through its ToString text.
            For k = 0 To Me.lstView.Items.Count - 1
                ' Each item is copied on its own line.
                sbList.Append(Me.lstView.Items(k)).AppendLine()
            Next
            ' The text is never empty here, because the count is above zero and every item adds at
            ' least a line break.
            System.Windows.Forms.Clipboard.SetText(sbList.ToString)
            sbList.Clear()
            sbList = Nothing
        End If
    End Sub
    Private Sub ctxMenuCopySelectedToClipboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctxMenuCopySelectedToClipboard.Click
        If Me.lstView.Items.Count > 0 Then
            ' Clipboard.SetText throws on an empty string, so an empty selected item is skipped.
            If Me.lstView.SelectedItem IsNot Nothing AndAlso Me.lstView.SelectedItem.ToString.Length > 0 Then
                ' With no selection, nothing is copied and the clipboard keeps its old content.
                System.Windows.Forms.Clipboard.SetText(Me.lstView.SelectedItem.ToString)
            End If
        End If
    End Sub

End Class
