' Edits one report layout stored in unEdDeclare.objReportLayouts: its name, type, target grid,
' paper, orientation, margins and folding mark. Setting ReportLayoutName loads the stored layout
' into the controls through PrepareDialogForDisplaying, so it must be set before the form is used.
' Shown then preselects the system default printer. The page-setup button fills the paper and
' margin boxes from a chosen printer. Apply converts the boxes back into layout properties,
' re-keys the dictionary on rename and updates open layout documents in the MDI form; lengths are
' shown in millimetres and stored in hundredths of an inch.
Option Explicit On

Imports System.Drawing.Printing

Friend Class unEdFrmLayoutEdit
    Private _mReportLayoutName As String = ""
    ''' <summary>
    ''' Paper kind code for the PaperSize built by Apply; -1 means none is known, and Apply then
    ''' leaves RawKind at the value the PaperSize constructor gave it. It is filled from the stored
    ''' layout or from the page-setup dialog.
    ''' </summary>
    Private _mRawKind As Int32 = -1
    ''' <summary>
    ''' Passed with the form to SetHelpNavigatorAttributes in the constructor.
    ''' </summary>
    Private hlp As HelpProvider

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        SetHelpNavigatorAttributes(hlp, Me)
    End Sub

#Region "FormParams"

    ''' <summary>
    ''' Key of the edited layout in objReportLayouts; after a successful rename in Apply it holds
    ''' the new key.
    ''' </summary>
    Public Property ReportLayoutName() As String
        Get
            Return _mReportLayoutName
        End Get
        Set(ByVal Value As String)
            _mReportLayoutName = Value
            ' The resource text is a format string, so its {0} receives the layout name.
            Me.Text = String.Format(UpdateLanguageOfItem("unEdFrmLayoutEdit.Text"), _mReportLayoutName)
            ' Reloads every control; a name missing from objReportLayouts leaves the controls
            ' cleared without raising an error.
            PrepareDialogForDisplaying()
        End Set
    End Property

#End Region

#Region "FormEvents"

    Private Sub unEdFrmLayoutEdit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me, False)
    End Sub

    Private Sub unEdFrmLayoutEdit_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Overrides the first-printer selection made by PrepareDialogForDisplaying: a fresh
        ' PrinterSettings names the system default printer, which is chosen if it passed the
        ' validity filter, otherwise the first listed printer is chosen.
        If (cbPrinters.Items.Count > 0) Then
            Dim myPrinter As New Printing.PrintDocument
            myPrinter.PrinterSettings = New Printing.PrinterSettings
            If (cbPrinters.Items.Contains(myPrinter.PrinterSettings.PrinterName)) Then
                cbPrinters.SelectedIndex = cbPrinters.Items.IndexOf(myPrinter.PrinterSettings.PrinterName)
            Else
                cbPrinters.SelectedIndex = 0
            End If
            myPrinter.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Writes the controls into the stored layout object only when _mReportLayoutName names an
    ''' existing entry, otherwise it does nothing; the dialog stays open afterwards.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            'kontrola jmena sablony prechazejici na jiz existujici
            If (_mReportLayoutName.Length > 0 AndAlso _
                unEdDeclare.objReportLayouts.Count > 0 AndAlso _
                unEdDeclare.objReportLayouts.ContainsKey(_mReportLayoutName)) Then
                Dim objTmpLayout As unEdReportLayout = unEdDeclare.objReportLayouts.Item(_mReportLayoutName)

                ' A rename to a key already used by another layout is refused before anything is
                ' changed, so dictionary keys stay unique.
                If (Not String.Equals(txtLayoutName.Text, _mReportLayoutName)) Then
                    If (unEdDeclare.objReportLayouts.ContainsKey(txtLayoutName.Text)) Then
                        MessageBox.Show(UpdateLanguageOfItem("unEdFrmLayoutEdit.name_already_exists"), _
                                        UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    Else
                        objTmpLayout.Name = txtLayoutName.Text
                    End If
                End If

                '-----------
                With objTmpLayout
                    ' The combo index is cast straight to enumLayoutType, so the item order added
                    ' in PrepareDialogForDisplaying must follow the enum's order. GridName is
                    ' written only for a global template; other types keep whatever grid name they
                    ' had.
                    .Type = CType(cmbLayoutType.SelectedIndex, unEdDeclare.enumLayoutType)
                    If (.Type = unEdDeclare.enumLayoutType.GlobalTemplate) Then
                        If (cmbLayoutGrid.SelectedIndex > -1) Then
                            .GridName = cmbLayoutGrid.SelectedItem.ToString
                        Else
                            .GridName = ""
                        End If
                    End If

                    ' Millimetres become hundredths of an inch: one hundredth is 0.254 mm, so 210
                    ' mm / 0.254 = 826.77, rounded to 827, and exact halves round to even. An
                    ' empty or non-numeric box throws here, the Catch logs it, and properties
                    ' assigned above keep their new values.
                    Dim mySize As New System.Drawing.Printing.PaperSize( _
                            txtPageName.Text, _
                            CType(Math.Round(CType(Math.Round(CType(txtPageWidth.Text, Int32) / 0.254, 0), Decimal), 0), Int32), _
                            CType(Math.Round(CType(Math.Round(CType(txtPageHeight.Text, Int32) / 0.254, 0), Decimal), 0), Int32))
                    ' Restores the paper kind, because a PaperSize built from name and dimensions
                    ' reports a custom kind.
                    If (_mRawKind <> -1) Then
                        mySize.RawKind = _mRawKind
                    End If
                    .Page = mySize
                    .Landscape = chkPageLandscape.Checked
                    ' FromLTRB takes right and bottom as coordinates, so the right and bottom
                    ' margin widths come back unchanged through the rectangle's Right and Bottom,
                    ' which PrepareDialogForDisplaying reads.
                    Dim myRectangle As System.Drawing.Rectangle = Drawing.Rectangle.FromLTRB( _
                            CType(Math.Round(CType(Math.Round(CType(txtMarginsLeft.Text, Int32) / 0.254, 0), Decimal), 0), Int32), _
                            CType(Math.Round(CType(Math.Round(CType(txtMarginsTop.Text, Int32) / 0.254, 0), Decimal), 0), Int32), _
                            CType(Math.Round(CType(Math.Round(CType(txtMarginsRight.Text, Int32) / 0.254, 0), Decimal), 0), Int32), _
                            CType(Math.Round(CType(Math.Round(CType(txtMarginsBottom.Text, Int32) / 0.254, 0), Decimal), 0), Int32))
                    .Margins = myRectangle
                    .ShowMargins = chkMarginsShow.Checked
                    ' Same millimetre conversion; the page-setup dialog never fills these two
                    ' boxes.
                    Dim myFoldingMark As Drawing.Size = New Drawing.Size( _
                            CType(Math.Round(CType(Math.Round(CType(txtFoldingMarkWidth.Text, Int32) / 0.254, 0), Decimal), 0), Int32), _
                            CType(Math.Round(CType(Math.Round(CType(txtFoldingMarkHeight.Text, Int32) / 0.254, 0), Decimal), 0), Int32))
                    .FoldingMark = myFoldingMark
                    .ShowFoldingMark = chkFoldingMarkShow.Checked
                End With

                '---------------
                'prepsani nazvu
                Dim objDocForm As unEdMDIForm = My.Application.OpenForms("unEdMDIForm")
                ' Same key: the object is written back under it, which changes the stored entry
                ' only if unEdReportLayout is a value type.
                If (String.Equals(_mReportLayoutName, objTmpLayout.Name)) Then
                    unEdDeclare.objReportLayouts.Item(_mReportLayoutName) = objTmpLayout
                Else
                    Dim sOldReportLayoutName As String = _mReportLayoutName
                    ' Re-keys by removing the old name and adding the new one, and
                    ' _mReportLayoutName follows so a later Apply still finds the entry.
                    unEdDeclare.objReportLayouts.Remove(_mReportLayoutName)
                    _mReportLayoutName = objTmpLayout.Name
                    unEdDeclare.objReportLayouts.Add(objTmpLayout.Name, objTmpLayout)

                    'prepsat ve vsech treba otevrenych formularich sablonu
                    If (objDocForm.dockPanel.DocumentsCount > 0) Then
                        For Each myFrm As unEdFrmLayout In objDocForm.dockPanel.Documents.OfType(Of unEdFrmLayout)()
                            ' Documents on the old name are moved to the new one; those already on
                            ' the new name are assigned again, which runs their ReportLayoutName
                            ' setter once more.
                            If (String.Equals(myFrm.ReportLayoutName, sOldReportLayoutName) OrElse _
                                String.Equals(myFrm.ReportLayoutName, _mReportLayoutName)) Then
                                myFrm.ReportLayoutName = _mReportLayoutName
                            End If
                        Next
                    End If
                End If

                ' Runs after every applied change, whether or not the name changed.
                objDocForm.RefreshListOfData()
                objDocForm.PublicRedrawAll(0, Nothing)
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmLayoutEdit:cmdApply_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closes without touching the stored layout, so anything not applied is lost.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPage.Click
        Try
            ' Nothing happens without a printer selection or when that printer's settings are not
            ' valid.
            If (cbPrinters.SelectedIndex > -1) Then
                Dim myPrinter As New Printing.PrintDocument
                myPrinter.PrinterSettings = New Printing.PrinterSettings
                myPrinter.PrinterSettings.PrinterName = cbPrinters.Items(cbPrinters.SelectedIndex).ToString
                If (myPrinter.PrinterSettings.IsValid) Then
                    ' Page settings are rebuilt for the selected printer so the dialog opens with
                    ' that printer's defaults, not the default printer's.
                    myPrinter.DefaultPageSettings = New Printing.PageSettings(myPrinter.PrinterSettings)

                    Dim myPageSetupDialog As New PageSetupDialog
                    With myPageSetupDialog
                        .Reset()
                        .AllowMargins = True
                        .AllowOrientation = True
                        .AllowPaper = True
                        .AllowPrinter = True
                        .Document = myPrinter
                        .PageSettings = myPrinter.DefaultPageSettings
                        .PrinterSettings = myPrinter.PrinterSettings
                    End With

                    If (myPageSetupDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                        myPrinter.DefaultPageSettings = myPageSetupDialog.PageSettings
                        myPrinter.PrinterSettings = myPageSetupDialog.PrinterSettings

                        With myPrinter.DefaultPageSettings
                            ' Shown in millimetres: 827 hundredths of an inch × 0.254 = 210.06,
                            ' shown as 210. The margins-shown and folding-mark controls keep their
                            ' values.
                            txtPageName.Text = .PaperSize.PaperName
                            txtPageWidth.Text = Math.Round((CType(.PaperSize.Width, Double) * 0.254), 0).ToString
                            txtPageHeight.Text = Math.Round((CType(.PaperSize.Height, Double) * 0.254), 0).ToString
                            chkPageLandscape.Checked = .Landscape

                            ' Kept so Apply puts the chosen paper kind on the PaperSize it builds.
                            _mRawKind = .PaperSize.RawKind

                            txtMarginsLeft.Text = Math.Round((CType(.Margins.Left, Double) * 0.254), 0).ToString
                            txtMarginsTop.Text = Math.Round((CType(.Margins.Top, Double) * 0.254), 0).ToString
                            txtMarginsRight.Text = Math.Round((CType(.Margins.Right, Double) * 0.254), 0).ToString
                            txtMarginsBottom.Text = Math.Round((CType(.Margins.Bottom, Double) * 0.254), 0).ToString
                        End With
                    End If
                    myPageSetupDialog.Dispose()
                End If
                myPrinter.Dispose()
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmLayoutEdit:cmdPage_Click", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Any type change clears the grid choice; index 0, the individual item, also disables the grid
    ''' list.
    ''' </summary>
    Private Sub cmbLayoutType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLayoutType.SelectedIndexChanged
        Try
            If (cmbLayoutType.SelectedIndex > -1) Then
                If (cmbLayoutType.SelectedIndex = 0) Then
                    cmbLayoutGrid.Enabled = False
                    cmbLayoutGrid.SelectedIndex = -1
                Else
                    cmbLayoutGrid.Enabled = True
                    cmbLayoutGrid.SelectedIndex = -1
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmLayoutEdit:cmbLayoutType_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Clears every control, refills the type, grid and printer lists, then loads the layout named
    ''' by _mReportLayoutName if it exists. Called from the ReportLayoutName setter, so the lists
    ''' are rebuilt on each assignment.
    ''' </summary>
    Private Sub PrepareDialogForDisplaying()
        Try
            txtLayoutName.Text = ""

            cmbLayoutType.Items.Clear()
            cmbLayoutType.Items.Add(UpdateLanguageOfItem("unEdFrmLayoutEdit.type_individual"))
            cmbLayoutType.Items.Add(UpdateLanguageOfItem("unEdFrmLayoutEdit.type_global_template"))
            cmbLayoutType.SelectedIndex = -1

            cmbLayoutGrid.Items.Clear()
            ' Re-enabled because an earlier individual type may have disabled it; selecting the
            ' type below disables it again when needed.
            cmbLayoutGrid.Enabled = True
            If (unEdDeclare.objGrids.Count > 0) Then
                For Each myItem As KeyValuePair(Of String, unEdDeclare.structGrid) In unEdDeclare.objGrids
                    cmbLayoutGrid.Items.Add(myItem.Value.name)
                Next
                cmbLayoutGrid.SelectedIndex = -1
            End If

            txtPageName.Text = ""
            txtPageWidth.Text = ""
            txtPageHeight.Text = ""
            txtMarginsLeft.Text = ""
            txtMarginsTop.Text = ""
            txtMarginsRight.Text = ""
            txtMarginsBottom.Text = ""
            chkMarginsShow.Checked = False
            txtFoldingMarkWidth.Text = ""
            txtFoldingMarkHeight.Text = ""
            chkFoldingMarkShow.Checked = False

            cbPrinters.Items.Clear()
            Dim myPrinterSettings As New Printing.PrinterSettings
            ' Only printers whose settings report valid are listed; one PrinterSettings object is
            ' reused for every check.
            For Each myPrinterName As String In Printing.PrinterSettings.InstalledPrinters
                myPrinterSettings.PrinterName = myPrinterName.ToString
                If (myPrinterSettings.IsValid) Then
                    cbPrinters.Items.Add(myPrinterName.ToString)
                End If
            Next
            If (cbPrinters.Items.Count > 0) Then
                cbPrinters.SelectedIndex = 0
            End If

            If (_mReportLayoutName.Length > 0 AndAlso _
                unEdDeclare.objReportLayouts.Count > 0 AndAlso _
                unEdDeclare.objReportLayouts.ContainsKey(_mReportLayoutName)) Then
                Dim objTmpLayout As unEdReportLayout = unEdDeclare.objReportLayouts.Item(_mReportLayoutName)

                txtLayoutName.Text = objTmpLayout.Name
                ' The type must be set before the grid: its SelectedIndexChanged handler resets
                ' the grid selection to -1, so the reverse order would lose it. A grid name no
                ' longer in objGrids gives IndexOf -1, which means no selection.
                cmbLayoutType.SelectedIndex = CType(objTmpLayout.Type, Int32)
                If (objTmpLayout.Type = unEdDeclare.enumLayoutType.GlobalTemplate) Then
                    cmbLayoutGrid.SelectedIndex = cmbLayoutGrid.Items.IndexOf(objTmpLayout.GridName)
                End If

                txtPageName.Text = objTmpLayout.Page.PaperName
                ' Stored hundredths of an inch shown as whole millimetres, the inverse of the
                ' conversion in cmdApply_Click.
                txtPageWidth.Text = Math.Round((objTmpLayout.Page.Width * 0.254), 0).ToString
                txtPageHeight.Text = Math.Round((objTmpLayout.Page.Height * 0.254), 0).ToString
                chkPageLandscape.Checked = objTmpLayout.Landscape

                ' Keeps the stored paper kind for Apply unless the page-setup dialog later
                ' supplies another.
                _mRawKind = objTmpLayout.Page.RawKind

                txtMarginsLeft.Text = Math.Round((objTmpLayout.Margins.Left * 0.254), 0).ToString
                txtMarginsTop.Text = Math.Round((objTmpLayout.Margins.Top * 0.254), 0).ToString
                txtMarginsRight.Text = Math.Round((objTmpLayout.Margins.Right * 0.254), 0).ToString
                txtMarginsBottom.Text = Math.Round((objTmpLayout.Margins.Bottom * 0.254), 0).ToString
                chkMarginsShow.Checked = objTmpLayout.ShowMargins

                txtFoldingMarkWidth.Text = Math.Round((objTmpLayout.FoldingMark.Width * 0.254), 0).ToString
                txtFoldingMarkHeight.Text = Math.Round((objTmpLayout.FoldingMark.Height * 0.254), 0).ToString
                chkFoldingMarkShow.Checked = objTmpLayout.ShowFoldingMark
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmLayoutEdit:PrepareDialogForDisplaying", ex, "", "unEd")
        End Try
    End Sub

End Class
