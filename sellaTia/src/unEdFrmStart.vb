Imports System.Windows.Forms

Public Class unEdFrmStart

#Region "Form load and close"
    Private Sub unEdFrmStart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        unEdLanguage.UpdateLanguageOfForm(Me, True)

        ' A non-empty ProjectName counts as a previous project, and checking rbPrevious here
        ' overrides the designer default of rbNew.
        If unEdDeclare.ApplicationInfo.ProjectName.Length > 0 Then
            Me.rbPrevious.Checked = True
            Me.rbPrevious.Enabled = True
            Me.txtPrevious.Enabled = True
            Me.txtPrevious.Text = unEdDeclare.ApplicationInfo.ProjectName
        Else
            Me.rbPrevious.Enabled = False
            Me.txtPrevious.Enabled = False
            Me.txtPrevious.Text = ""
        End If
    End Sub
#End Region 'Form load and close

#Region "OK click"
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If Me.rbNew.Checked = True Then
            unEdDeclare.ApplicationInfo.ProjectName = ""
        Else
            If Me.rbExisting.Checked = True Then
                'Get filename of project to open
                Dim FileNames As List(Of String) = Nothing
                FileNames = unEdSystemDialogues.ShowOpenFileDialogue(FileTypeCategory.Project, unEdLanguage.UpdateLanguageOfItem("dialogue.open_project"), False, True, "")
                ' If the dialogue returns nothing or not exactly one file, ProjectName keeps its
                ' previous value and the form stays open.
                If Not FileNames Is Nothing Then
                    'Check and open
                    If FileNames.Count = 1 Then
                        unEdDeclare.ApplicationInfo.ProjectName = FileNames.Item(0)
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            Else
                ' Nothing to assign, because ProjectName still holds the path shown in
                ' txtPrevious.
                If Me.rbPrevious.Checked = True Then
                    'Project already set
                End If
            End If
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region 'OK click

End Class
