' Holds the service object shared across the DMT code, plus helpers for localised form text,
' open-file dialogs, number text and plane geometry on unEdPoint values.
' CreateInstanceOfUnEdService fills unEdService by reflection. It has to run before the
' localisation and dialog helpers, which call the service without checking for Nothing. The
' localisation helpers walk a form's control tree and ask the service for texts under keys shaped
' "unEd.DMT.<form name>.<control name>.Text". The geometry helpers treat X and Y as plane
' coordinates and use Z only where asked.
Imports System.Reflection
Imports System.Windows.Forms
Imports sellaTia
Imports sellaTia.TypeLib
Module unEdDMTMain

    ''' <summary>
    ''' Nothing until CreateInstanceOfUnEdService succeeds; only GlobalWriteError checks for that
    ''' before using it.
    ''' </summary>
    Friend unEdService As unEdServis
    Friend strApplicationPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

    ''' <summary>
    ''' Acts only while the service is Nothing: loads the "sellaTia" assembly and creates the first type
    ''' whose simple name is exactly "unEdServis" through its parameterless constructor. If none
    ''' matches, the field stays Nothing, and errors caught here are also shown in a message box
    ''' because GlobalWriteError needs the service.
    ''' </summary>
    Friend Sub CreateInstanceOfUnEdService()
        Try
            If IsNothing(unEdService) Then
                Dim mainAssembly As Assembly = Assembly.Load("sellaTia")
                If ((Not mainAssembly Is Nothing)) Then
                    Dim allTypes() As System.Type
                    allTypes = mainAssembly.GetTypes
                    For Each oNewObject As System.Type In allTypes
                        If String.Equals(oNewObject.Name, "unEdServis") Then
                            unEdService = CType(System.Activator.CreateInstance(oNewObject), unEdServis)
                            Exit For
                        End If
                    Next
                    mainAssembly = Nothing
                Else
                    MessageBox.Show("unEd.unEdServis not available", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GlobalWriteError("unEdDMTMain:CreateInstanceOfUnEdService", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the caption with no check of the returned text, unlike UpdateButtonItem, then passes
    ''' each top-level control to UpdateControl, which recurses into containers. For a form named
    ''' frmMain the caption key is "unEd.DMT.frmMain.Text".
    ''' </summary>
    Friend Sub UpdateLanguageOfForm(ByRef frmForm As Form)
        frmForm.Text = unEdService.GetLanguageCorrectTextOfItem($"unEd.DMT.{frmForm.Name}.Text")
        For Each c As Control In frmForm.Controls
            Call UpdateControl(frmForm.Name, c)
        Next c
    End Sub

    ''' <summary>
    ''' Types are compared exactly with GetType() Is, so subclasses such as the ToolStrip-derived
    ''' MenuStrip and StatusStrip, or any custom button class, fall through unchanged. Nested
    ''' controls still use the form's name, so a button btnOK inside a GroupBox looks up
    ''' "unEd.DMT.frmMain.btnOK.Text".
    ''' </summary>
    Friend Sub UpdateControl(form_name As String, ByRef c As Control)
        If c.GetType() Is GetType(Button) OrElse c.GetType() Is GetType(Label) OrElse c.GetType() Is GetType(CheckBox) OrElse c.GetType() Is GetType(RadioButton) Then
            c.Text = unEdService.GetLanguageCorrectTextOfItem($"unEd.DMT.{form_name}.{c.Name}.Text")

        ElseIf c.GetType() Is GetType(GroupBox) OrElse c.GetType() Is GetType(TabPage) OrElse c.GetType() Is GetType(TableLayoutPanel) Then
            c.Text = unEdService.GetLanguageCorrectTextOfItem($"unEd.DMT.{form_name}.{c.Name}.Text")
            For Each ch As Control In c.Controls
                Call UpdateControl(form_name, ch)
            Next ch

        ElseIf c.GetType() Is GetType(TabControl) Then
            For Each page As TabPage In CType(c, TabControl).TabPages
                Call UpdateControl(form_name, page)
            Next page

        ElseIf c.GetType() Is GetType(ToolStrip) Then
            For i As Integer = 0 To CType(c, ToolStrip).Items.Count - 1
                ' Only items whose exact type is ToolStripButton are translated; labels,
                ' drop-downs and separators keep their text.
                If CType(c, ToolStrip).Items(i).GetType() Is GetType(ToolStripButton) Then
                    Call UpdateButtonItem(form_name, CType(CType(c, ToolStrip).Items(i), ToolStripButton))
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' A returned value equal to the key is taken as no translation, and the designer's text is
    ''' kept. Text and ToolTipText are checked separately, so either can be translated alone.
    ''' </summary>
    Friend Sub UpdateButtonItem(form_name As String, ByRef tsb As ToolStripButton)
        Dim code As String = $"unEd.DMT.{form_name}.{tsb.Name}.Text"
        Dim value As String = unEdService.GetLanguageCorrectTextOfItem(code)
        If (Not String.Equals(value, code)) Then tsb.Text = value
        code = $"unEd.DMT.{form_name}.{tsb.Name}.ToolTipText"
        value = unEdService.GetLanguageCorrectTextOfItem(code)
        If (Not String.Equals(value, code)) Then tsb.ToolTipText = value
    End Sub

    ''' <summary>
    ''' WhatType 0 and 1 pick the title and filter keys; any other value leaves the dialog's default
    ''' title and filter. Returns an empty string on cancel or error. The start folder is the
    ''' service's ActiveDirectory, or Documents when that is empty, and after OK the chosen file's
    ''' folder is stored back so the next dialog opens there.
    ''' </summary>
    Friend Function ShowOpenFileDialogue(WhatType As Short) As String
        ShowOpenFileDialogue = ""
        Dim fDlg As OpenFileDialog = Nothing
        Try
            fDlg = New OpenFileDialog
            With fDlg
                If WhatType = 0 Then
                    .Title = unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.open_0_title")
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.open_0_filter")
                ElseIf WhatType = 1 Then
                    .Title = unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.open_1_title")
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.open_1_filter")
                End If
                .FilterIndex = 1
                .CheckFileExists = True
                .Multiselect = False
                strApplicationPath = unEdService.ActiveDirectory
                If strApplicationPath.Length < 1 Then strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                .InitialDirectory = strApplicationPath
            End With
            If (fDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                ShowOpenFileDialogue = fDlg.FileName()
                strApplicationPath = My.Computer.FileSystem.GetFileInfo(ShowOpenFileDialogue).DirectoryName
                unEdService.ActiveDirectory = strApplicationPath
            End If
            fDlg.Dispose()
            ' Clearing the variable keeps the Finally block from disposing a second time; Finally
            ' disposes only when an exception skipped the line above.
            fDlg = Nothing
        Catch ex As Exception
            Call GlobalWriteError("unEdDMTMain:ShowOpenFileDialogue", ex)
        Finally
            If fDlg IsNot Nothing Then fDlg.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns text, not a number; callers rely on implicit conversion. Text that does not parse
    ''' without thousands separators (so "0,5" under en-US is not 5) has ".", "," and "#" replaced in
    ''' turn by the current separator, cumulatively, stopping at the first parse: with "." as
    ''' separator, "12#5" parses only after the third step, as "12.5". If nothing parses, the fully
    ''' replaced text is returned.
    ''' </summary>
    Friend Function StringToNumber(strText As String) As String
        Dim CurrentDecimalPoint As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim decimal_points_arr() As String = New String() {".", ",", "#"}
        Dim number_dbl As Double = 0

        ' NumberStyles.Float accepts a sign, one decimal separator, an exponent and surrounding
        ' whitespace, so "1.5E3" passes unchanged under a "." culture. Under en-US, "0,5" fails
        ' here; the loop's first step changes nothing and the second turns the text into "0.5",
        ' which parses.
        If (Not Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, number_dbl)) Then
            For i As Integer = 0 To decimal_points_arr.Length - 1
                strText = strText.Replace(decimal_points_arr(i), CurrentDecimalPoint)
                If Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, number_dbl) Then
                    Exit For
                End If
            Next
        End If
        Return strText
    End Function

    ''' <summary>
    ''' Errors are dropped silently while unEdService is Nothing; otherwise they are reported under
    ''' the fixed source name "unEd.DMT".
    ''' </summary>
    Friend Sub GlobalWriteError(ProcedureName As String, ex As Exception, Optional AddInfo As String = "")
        If (Not unEdService Is Nothing) Then unEdService.ReportError("unEd.DMT", ProcedureName, ex, AddInfo)
    End Sub

    ''' <summary>
    ''' Z is ignored unless Use3D is True: for (0,0,0) and (3,4,12) the result is 5 in 2D and 13 in
    ''' 3D.
    ''' </summary>
    Public Function PointToPointDistance(p1 As unEdPoint, p2 As unEdPoint, Optional Use3D As Boolean = False) As Double
        '2D point in "plane" coordinate system
        Dim rv As Double = Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2)
        '3D point in "plane" coordinate system
        If Use3D Then
            rv = rv + Math.Pow(p1.Z - p2.Z, 2)
        End If
        Return Math.Sqrt(rv)
    End Function

    ''' <summary>
    ''' Only X and Y of intersect_point are written, and only when True is returned. Its Z, and on
    ''' False the whole point, stay as they were, so the caller must pass an existing point whenever
    ''' an intersection is possible.
    ''' </summary>
    Public Function IntersectionOfTwoLines(LineA0 As unEdPoint, LineA1 As unEdPoint, LineB0 As unEdPoint, LineB1 As unEdPoint, ByRef intersect_point As unEdPoint, Optional including_vertexes As Boolean = True, Optional is_line_segment As Boolean = True) As Boolean

        Dim rv As Boolean = False
        Dim intersect_x As Double, intersect_y As Double
        rv = Inner_IntersectionOfTwoLines(LineA0.X, LineA0.Y, LineA1.X, LineA1.Y, LineB0.X, LineB0.Y, LineB1.X, LineB1.Y, intersect_x, intersect_y, including_vertexes, is_line_segment)
        If rv Then
            intersect_point.X = intersect_x
            intersect_point.Y = intersect_y
        End If
        Return rv
    End Function

    ''' <summary>
    ''' Treats each line as start + t * (end - start) and solves for t1 and t2 with the 2D cross
    ''' product. A zero denominator, from parallel or collinear lines or a zero-length segment,
    ''' returns False without writing the out values.
    ''' </summary>
    Private Function Inner_IntersectionOfTwoLines(start1x As Double, start1y As Double, end1x As Double, end1y As Double, start2x As Double, start2y As Double, end2x As Double, end2y As Double,
                          ByRef intersectx As Double, ByRef intersecty As Double, Optional including_vertexes As Boolean = True, Optional is_line_segment As Boolean = True) As Boolean
        Dim rv As Boolean = False
        ' Get the segments' parameters.
        Dim dx1 As Double = end1x - start1x
        Dim dy1 As Double = end1y - start1y
        Dim dx2 As Double = end2x - start2x
        Dim dy2 As Double = end2y - start2y

        ' Solve for t1 and t2
        Dim denominator As Double = (dx1 * dy2 - dy1 * dx2)
        If (denominator <> 0) Then
            ' Example: A from (0,0) to (2,2) and B from (0,2) to (2,0) give denominator 2*(-2) -
            ' 2*2 = -8 and t1 = t2 = -4 / -8 = 0.5, which yields the point (1,1).
            Dim t1 As Double = ((start1y - start2y) * dx2 - (start1x - start2x) * dy2) / denominator
            Dim t2 As Double = ((start1y - start2y) * dx1 - (start1x - start2x) * dy1) / denominator

            ' Find the point of intersection.
            intersectx = start1x + t1 * dx1
            intersecty = start1y + t1 * dy1

            ' Infinite lines accept any t. Segments with vertexes accept t in [0,1], so lines
            ' meeting at an end point count. Segments without vertexes need t strictly inside
            ' (0,1). The point is computed before this test, but the caller copies it only on
            ' True.
            If Not is_line_segment Then
                rv = True
            ElseIf including_vertexes Then
                If (t1 >= 0) AndAlso (t1 <= 1) AndAlso (t2 >= 0) AndAlso (t2 <= 1) Then
                    rv = True
                End If
            Else
                If (t1 > 0) AndAlso (t1 < 1) AndAlso (t2 > 0) AndAlso (t2 < 1) Then
                    rv = True
                End If
            End If
        End If
        Return rv
    End Function

    ''' <summary>
    ''' Sets p.Z on the straight grade from pl_0 to pl_1, using plane distances. p is not projected
    ''' onto the line; its distance from pl_0 is used as it is. Example: pl_0 at Z 10, pl_1 at
    ''' distance 4 with Z 18, and p at distance 1 from pl_0 give Z = 10 + 1 * 8 / 4 = 12.
    ''' </summary>
    Public Sub Interpolation_PointOnLine(pl_0 As unEdPoint, pl_1 As unEdPoint, ByRef p As unEdPoint)
        Dim L As Double
        Dim H As Double
        Dim l1 As Double
        L = PointToPointDistance(pl_0, pl_1)
        H = pl_1.Z - pl_0.Z
        l1 = PointToPointDistance(pl_0, p)
        p.Z = pl_0.Z + (l1 * (H / L))
    End Sub

End Module
