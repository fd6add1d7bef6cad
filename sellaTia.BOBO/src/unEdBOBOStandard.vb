' A dialog that evaluates sewer model results from up to two result files: a foul flow (base flow)
' file and an extreme event file. When OK is pressed, it first requires rows in the k_usek table
' and the needed fields. Then, for each path box that is filled, it opens that result file, runs
' the matching evaluation type and reports success or failure in the status bar. The two browse
' tools fill those path boxes.
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Data.SqlClient
Public Class unEdBOBOStandard


  Private Sub unEdBOBOStandard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Replaces the control texts with the current language before the user sees the form.
    UpdateLanguageOfForm(Me)
  End Sub


  Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub


  Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
    ' When k_usek has no rows, OK does nothing at all: no status message is shown and the dialog
    ' stays open.
    If unEdBOBOMain.unEdService.Table("k_usek").RowCount > 0 Then

      ' The field check always uses the extreme event type and the weir/pump option, even when
      ' only the foul flow path is filled.
      If Not MakeSureFieldsExists(enumEvaluationType.StandardExtremEvent, Me.cbWeirPump.Checked) Then Exit Sub

      Dim Success As Boolean = False

      If Me.txtBaseFlowPRF.Text.Length > 0 Then
        unEdBOBOMain.unEdService.StatusValue(unEdBOBOMain.unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_bobo"))
        unEdBOBOMain.unEdService.StartProgress()

        ' A missing file skips both steps, so Success stays False and the fail status is shown.
        If My.Computer.FileSystem.FileExists(Me.txtBaseFlowPRF.Text) Then
          Success = OpenMouseMike1DResultFile(Me.txtBaseFlowPRF.Text)
          If Success Then Success = SewerResultEvaluation(enumEvaluationType.BaseFlow, Me.cbWeirPump.Checked)
        End If

        unEdBOBOMain.unEdService.EndProgress()

        If Success Then
          unEdBOBOMain.unEdService.StatusValue(unEdBOBOMain.unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_foul_flow_analysis_success"))
        Else
          unEdBOBOMain.unEdService.StatusValue(unEdBOBOMain.unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_foul_flow_analysis_fail"))
        End If

      End If

      ' Reset so a successful foul flow run cannot make the storm flow status read as a success.
      Success = False
      If Me.txtExtremPRF.Text.Length > 0 Then
        unEdBOBOMain.unEdService.StatusValue(unEdBOBOMain.unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_bobo"))
        unEdBOBOMain.unEdService.StartProgress()

        If My.Computer.FileSystem.FileExists(Me.txtExtremPRF.Text) Then
          Success = OpenMouseMike1DResultFile(Me.txtExtremPRF.Text)
          If Success Then Success = SewerResultEvaluation(enumEvaluationType.StandardExtremEvent, Me.cbWeirPump.Checked)
        End If

        unEdBOBOMain.unEdService.EndProgress()

        If Success Then
          unEdBOBOMain.unEdService.StatusValue(unEdBOBOMain.unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_storm_flow_analysis_success"))
        Else
          unEdBOBOMain.unEdService.StatusValue(unEdBOBOMain.unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_storm_flow_analysis_fail"))
        End If
      End If
    End If

  End Sub

  Private Sub toolOpenBaseFlowPRF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolOpenBaseFlowPRF.Click
    Dim item As List(Of String) = ShowOpenFileDialogue(0, unEdBOBOMain.unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_open_foul_flow"), False)
    ' The first path returned by the dialog replaces whatever was in the box.
    Me.txtBaseFlowPRF.Text = item(0)
  End Sub


  Private Sub toolOpenExtremPRF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolOpenExtremPRF.Click
    Dim item As List(Of String) = ShowOpenFileDialogue(0, unEdBOBOMain.unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_open_extrem_events"), False)
    Me.txtExtremPRF.Text = item(0)
  End Sub

End Class
