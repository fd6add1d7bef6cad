' Collects the import source paths chosen on this dialog: one spreadsheet file or text-file
' folder, a DXF file, and a sorted set of spreadsheet files. Picked paths go into text boxes or
' into ListOfExcelFiles, which the caller reads after the dialog returns. OK sets the result and
' hides the form, and Cancel sets the result and closes it.
Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports HydraVyp.Profile
Imports System.Data.SQLite

Friend Class unEdImportZALBETORSewer

    Public ListOfExcelFiles As New List(Of String)

    Private Sub unEdImportZALBETORSewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        unEdImportMain.UpdateLanguageOfForm(Me)

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub toolOpenExcelFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolOpenExcelFile.Click
        ' The checked radio button decides whether a file or a whole folder is picked into the
        ' same text box.
        If rbnExcelFileExcel.Checked OrElse rbnExcelFileOdbc.Checked Then

            Dim aFiles As List(Of String) = unEdImportMain.ShowOpenFileDialogue(12)
            If Not (aFiles Is Nothing) Then
                If aFiles.Count > 0 Then
                    txtExcelFile.Text = aFiles(0)
                End If
            End If

        ElseIf rbnTextFiles.Checked Then
            Dim aFolder As String = unEdImportMain.ShowFolderBrowserDialog(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.show_folder_text_files"))
            ' An empty result leaves the previous path in place.
            If aFolder.Length > 0 Then
                txtExcelFile.Text = aFolder
            End If
        End If
    End Sub

    Private Sub toolOpenDxfFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolOpenDxfFile.Click
        Dim aFiles As List(Of String) = unEdImportMain.ShowOpenFileDialogue(0)
        If aFiles IsNot Nothing AndAlso aFiles.Count > 0 Then
            txtDxfFile.Text = aFiles(0)
        End If
    End Sub

    Private Sub ToolOpenMultipleExcelFile_Click(sender As Object, e As EventArgs) Handles toolOpenMultipleExcelFile.Click
        Dim aFiles As List(Of String) = unEdImportMain.ShowOpenFileDialogue(14)
        If Not (aFiles Is Nothing) Then
            If aFiles.Count > 0 Then
                ' Sorting first keeps both lists in the same alphabetical order.
                aFiles.Sort()
                lbExcelFiles.Items.Clear()
                ListOfExcelFiles.Clear()
                Dim intL As Integer
                For I As Integer = 0 To aFiles.Count - 1
                    ListOfExcelFiles.Add(aFiles(I))
                    ' Only the file name is shown, so "C:\data\a.xlsx" gives "a.xlsx". With no
                    ' backslash, -1 + 1 = 0 keeps the whole string.
                    intL = aFiles(I).LastIndexOf("\")
                    lbExcelFiles.Items.Add(aFiles(I).Substring(intL + 1))
                Next
            End If
        End If

    End Sub
End Class
