''' <summary>
''' Settings dialog that shows shared limit and gap values in text boxes on load and writes edited
''' values back when Apply is pressed. Apply normalizes each box with StringToNumber, updates only
''' the values whose text is numeric, copies the checkbox state, and then calls
''' SaveApplicationSettings. Cancel closes the dialog without changing any stored value.
''' </summary>
Public Class sellaTiaBOBOSettings

    Private Sub sellaTiaBOBOSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me)
        txtWaterLevelLimit.Text = WaterLevelLimit.ToString
        txtDischargeLimit.Text = DischargeLimit.ToString
        txtTimeLimit.Text = TimeLimit.ToString
        txtTimeGap.Text = TimeGap.ToString
        txtLTSGap.Text = LTSGap.ToString
        txtWeirDilutionRateTimeStepShift.Text = WeirDilutionRateTimeStepShift.ToString
        chkBothSides.Checked = boolBothSides
    End Sub

    'Zavřít uživatelské rozhraní
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    'Použít nastavení
    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        ' The converted text is written back into each box, so the IsNumeric checks below and the
        ' user both see it.
        txtWaterLevelLimit.Text = StringToNumber(txtWaterLevelLimit.Text)
        txtDischargeLimit.Text = StringToNumber(txtDischargeLimit.Text)
        txtTimeLimit.Text = StringToNumber(txtTimeLimit.Text)
        txtTimeGap.Text = StringToNumber(txtTimeGap.Text)
        txtLTSGap.Text = StringToNumber(txtLTSGap.Text)
        txtWeirDilutionRateTimeStepShift.Text = StringToNumber(txtWeirDilutionRateTimeStepShift.Text)
        ' Non-numeric text keeps the previous value. CInt rounds fractions to the nearest even
        ' whole number, so 2.5 gives 2 and 3.5 gives 4.
        If IsNumeric(txtWaterLevelLimit.Text) Then
            WaterLevelLimit = CInt(txtWaterLevelLimit.Text)
        End If
        If IsNumeric(txtDischargeLimit.Text) Then
            DischargeLimit = CSng(txtDischargeLimit.Text)
        End If
        If IsNumeric(txtTimeLimit.Text) Then
            TimeLimit = CInt(txtTimeLimit.Text)
        End If
        If IsNumeric(txtTimeGap.Text) Then
            TimeGap = CInt(txtTimeGap.Text)
        End If
        If IsNumeric(txtLTSGap.Text) Then
            LTSGap = CInt(txtLTSGap.Text)
        End If
        If IsNumeric(txtWeirDilutionRateTimeStepShift.Text) Then
            WeirDilutionRateTimeStepShift = CSng(txtWeirDilutionRateTimeStepShift.Text)
        End If
        boolBothSides = chkBothSides.Checked
        ' Persists only after every field has been assigned. Apply leaves the dialog open.
        SaveApplicationSettings()
    End Sub

End Class
