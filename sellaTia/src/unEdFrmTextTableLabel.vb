' A dialog that writes a label text into the text style of the features of one table, either every
' enabled feature or only the enabled and selected ones. Setting TableName fills the column picker
' and resets the inputs. The user builds an expression by inserting bracketed column names, then
' picks a font, colour, alignment and offset. Apply copies these inputs into a structLabelDef,
' evaluates the expression for each feature with unEdParser, and writes the text, and optionally
' the font and offset, into that feature's style. While the loop runs, the shared flag
' unEdDeclare.bGlobalStopRedrawing is set; afterwards the MDI form redraws everything. TableName
' must be set before Apply, because every lookup goes through mTableName.
Imports sellaTia.TypeLib
Imports sellaTia.Style

Friend Class unEdFrmTextTableLabel

    ''' <summary>
    ''' Key into unEdDeclare.objTables that every method of the dialog uses; it changes only through
    ''' the TableName setter.
    ''' </summary>
    Private mTableName As String = String.Empty

    Public Property TableName() As String
        Get
            Return Me.mTableName
        End Get
        Set(ByVal value As String)
            ' The name is stored first because both the title formatting and
            ' PrepareDialogForDisplaying read mTableName. Each set therefore also resets the
            ' inputs for the new table.
            Me.mTableName = value
            ' The localized format string receives the table's Description as its {0} argument.
            Me.Text = String.Format(unEdLanguage.UpdateLanguageOfItem("unEdFrmTextTableLabel.Text"), unEdDeclare.objTables(Me.mTableName).Description)
            Me.PrepareDialogForDisplaying()
        End Set
    End Property

    Private Sub unEdFrmTextTableLabel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        unEdLanguage.UpdateLanguageOfForm(Me, False)
    End Sub

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        ' The dialog stays open after Apply, with no DialogResult and no Close, so it can be
        ' applied again. The redraw comes after FillLabelOfTextTable, whose Finally has already
        ' cleared bGlobalStopRedrawing.
        Me.FillLabelOfTextTable()
        CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmbSourceColumn_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSourceColumn.SelectedIndexChanged
        Dim tmpStr As String

        Try
            ' Both checks stop anything being inserted while no column is selected, such as after
            ' the list is cleared, or when the item text is empty.
            If Me.cmbSourceColumn.SelectedIndex > -1 Then
                If Me.cmbSourceColumn.Items.Item(Me.cmbSourceColumn.SelectedIndex).ToString.Length > 0 Then
                    tmpStr = Me.txtValue.Text
                    ' Inserts "[column]" at the caret and does not replace any selected text. For
                    ' example, text "ab" with the caret at 1 and column NAME picked becomes
                    ' "a[NAME]b".
                    Me.txtValue.Text = tmpStr.Substring(0, Me.txtValue.SelectionStart) & _
                        "[" & Me.cmbSourceColumn.Items.Item(Me.cmbSourceColumn.SelectedIndex).ToString & "]" & _
                        tmpStr.Substring(Me.txtValue.SelectionStart)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTextTableLabel:cmbSourceColumn_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

    Private Sub lblFont_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFont.Click
        Dim oFontDialog As New FontDialog
        Dim oFont As Font

        ' The dialog opens with the current preview font and colour, so repeated picks start from
        ' the last choice.
        oFontDialog.Font = Me.lblFont.Font
        oFontDialog.Color = Me.lblFont.ForeColor
        oFontDialog.ShowColor = True
        If oFontDialog.ShowDialog = DialogResult.OK Then
            ' Only the family and style of the chosen font are kept. The preview is drawn at a
            ' fixed 12 px here and 16 px for the alignment label. The real label size comes from
            ' numTextSymbolSize in FillLabelDefStructure.
            oFont = New Font(oFontDialog.Font.FontFamily, 12, oFontDialog.Font.Style, GraphicsUnit.Pixel)
            Me.lblFont.Font = oFont
            Me.lblFont.Text = oFont.Name
            Me.lblFont.ForeColor = oFontDialog.Color
            oFont = New Font(oFontDialog.Font.FontFamily, 16, oFontDialog.Font.Style, GraphicsUnit.Pixel)
            Me.lblAligment.Font = oFont
        End If
    End Sub

    ''' <summary>
    ''' The label acts as a 3x3 grid with fixed thresholds at 20 and 30 px on both axes: below 20 is
    ''' left or top, 20 to 29 is centre or middle, and 30 or more is right or bottom. For example, a
    ''' click at (25, 35) gives BottomCenter.
    ''' </summary>
    Private Sub lblAligment_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAligment.MouseUp
        If e.Location.X < 20 Then
            If e.Location.Y < 20 Then
                Me.lblAligment.TextAlign = ContentAlignment.TopLeft
            ElseIf e.Location.Y < 30 Then
                Me.lblAligment.TextAlign = ContentAlignment.MiddleLeft
            Else
                Me.lblAligment.TextAlign = ContentAlignment.BottomLeft
            End If
        ElseIf e.Location.X < 30 Then
            If e.Location.Y < 20 Then
                Me.lblAligment.TextAlign = ContentAlignment.TopCenter
            ElseIf e.Location.Y < 30 Then
                Me.lblAligment.TextAlign = ContentAlignment.MiddleCenter
            Else
                Me.lblAligment.TextAlign = ContentAlignment.BottomCenter
            End If
        Else
            If e.Location.Y < 20 Then
                Me.lblAligment.TextAlign = ContentAlignment.TopRight
            ElseIf e.Location.Y < 30 Then
                Me.lblAligment.TextAlign = ContentAlignment.MiddleRight
            Else
                Me.lblAligment.TextAlign = ContentAlignment.BottomRight
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists only the columns that can be inserted into an expression, leaving out byte-array and
    ''' auto-increment columns, then clears the text and sets both offsets to "0". Font and
    ''' alignment keep their earlier values. Errors are logged, not raised.
    ''' </summary>
    Private Function PrepareDialogForDisplaying() As Boolean
        Dim boolValue As Boolean = False
        Dim boolAddColumn As Boolean
        Dim tmpColumns As DataColumnCollection

        Try
            Me.cmbSourceColumn.Items.Clear()
            tmpColumns = unEdDeclare.objTables(Me.mTableName).DataTable.Columns
            For iLoop As Integer = 0 To (tmpColumns.Count - 1)
                boolAddColumn = True
                'nezobrazí sloupce z outputu ST
                If String.Equals(tmpColumns(iLoop).DataType.FullName, "System.Byte[]") Then
                    boolAddColumn = False
                End If
                If tmpColumns(iLoop).AutoIncrement Then
                    boolAddColumn = False
                End If
                If boolAddColumn Then
                    Me.cmbSourceColumn.Items.Add(tmpColumns(iLoop).ColumnName)
                End If
            Next iLoop
            ' Leaves no column preselected, so the insert handler adds nothing until the user
            ' picks one.
            Me.cmbSourceColumn.SelectedIndex = -1

            Me.txtValue.Text = ""
            Me.lblFont.Text = Me.lblFont.Font.Name
            Me.txtOffsetX.Text = "0"
            Me.txtOffsetY.Text = "0"
        Catch ex As Exception
            GlobalWriteError("unEdFrmTextTableLabel:PrepareDialogForDisplaying", ex, "", "unEd")
        End Try

        Return boolValue
    End Function

    Private Sub FillLabelOfTextTable()
        Dim objProgressBox As New unEdServis
        Dim tmpColumns() As String
        Dim boolUpdateFont As Boolean
        Dim boolUpdateCoor As Boolean
        Dim tmpStructLabelDef As unEdDeclare.structLabelDef
        Dim oDataTable As DataTable
        Dim ProgressMaxValue As Integer
        Dim ProgressCurrentValue As Integer

        ' The progress box, wait cursor and stop-redraw flag are set before the Try, and the
        ' Finally restores all of them even if an exception is logged.
        objProgressBox.StatusValue(unEdLanguage.UpdateLanguageOfItem("status.adjusting_text_table"))
        objProgressBox.StartProgress()
        Me.Cursor = Cursors.WaitCursor
        unEdDeclare.bGlobalStopRedrawing = True

        Try
            ' structLabelDef is a value type, since its fields are written right after this.
            ' Resetting it to Nothing leaves Font empty, so FillLabelDefStructure creates a new
            ' clsFont.
            tmpStructLabelDef = Nothing

            Call FillLabelDefStructure(tmpStructLabelDef)
            oDataTable = unEdDeclare.objTables(Me.mTableName).DataTable
            ' The parser gets every column name, including the byte-array and auto-increment
            ' columns that the picker hides.
            ProgressMaxValue = oDataTable.Columns.Count - 1
            ReDim tmpColumns(ProgressMaxValue)

            For iLoop As Integer = 0 To ProgressMaxValue
                tmpColumns(iLoop) = oDataTable.Columns.Item(iLoop).ColumnName
            Next iLoop

            boolUpdateFont = Me.chkUpdateFont.Checked
            boolUpdateCoor = Me.chkUpdateOffset.Checked

            Dim boolSelectedOnly As Boolean = Me.chkSelectedOnly.Checked
            ProgressCurrentValue = 0
            ProgressMaxValue = unEdDeclare.objTables(Me.mTableName).Features.Count - 1
            If boolSelectedOnly Then
                'for selected only
                For iFeatures As Integer = 0 To ProgressMaxValue
                    If unEdDeclare.objTables(Me.mTableName).Features.Item(iFeatures).Enabled AndAlso unEdDeclare.objTables(Me.mTableName).Features.Item(iFeatures).Selected Then
                        Call FillLabelOfTextTableOfOneFeature(unEdDeclare.objTables(Me.mTableName).Features.Item(iFeatures), tmpColumns, iFeatures, tmpStructLabelDef, boolUpdateFont, boolUpdateCoor)
                    End If
                    ' Progress counts every feature visited, updated or not. With 4 features,
                    ' after index 1 it is CInt(100 * 2 / 4) = 50. With no features the loop does
                    ' not run, so there is no division by zero.
                    ProgressCurrentValue = CInt(100 * ((iFeatures + 1) / (ProgressMaxValue + 1)))
                    If Not (objProgressBox Is Nothing) Then objProgressBox.ProgressValue(ProgressCurrentValue)
                Next iFeatures
            Else
                'for all features
                For iFeatures As Integer = 0 To ProgressMaxValue
                    If unEdDeclare.objTables(Me.mTableName).Features.Item(iFeatures).Enabled Then
                        Call FillLabelOfTextTableOfOneFeature(unEdDeclare.objTables(Me.mTableName).Features.Item(iFeatures), tmpColumns, iFeatures, tmpStructLabelDef, boolUpdateFont, boolUpdateCoor)
                    End If
                    ProgressCurrentValue = CInt(100 * ((iFeatures + 1) / (ProgressMaxValue + 1)))
                    If Not (objProgressBox Is Nothing) Then objProgressBox.ProgressValue(ProgressCurrentValue)
                Next iFeatures
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTextTableLabel:FillLabelOfTextTable", ex, "", "unEd")
        Finally
            ' Cleared in the Finally so that one failed run cannot block all later redraws.
            unEdDeclare.bGlobalStopRedrawing = False
            objProgressBox.EndProgress()
            objProgressBox.ClearStatus()
            objProgressBox = Nothing
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Copies the dialog inputs into the label definition. An offset field that is empty or fails
    ''' IsNumeric becomes 0.
    ''' </summary>
    Private Sub FillLabelDefStructure(ByRef tmpLD As unEdDeclare.structLabelDef)
        tmpLD.source_table = Me.mTableName
        tmpLD.target_table = Me.mTableName
        tmpLD.target_value = Me.txtValue.Text
        If Me.txtOffsetX.Text.Length > 0 Then
            If IsNumeric(Me.txtOffsetX.Text) Then
                tmpLD.offset.X = CSng(Me.txtOffsetX.Text)
            Else
                tmpLD.offset.X = 0
            End If
        Else
            tmpLD.offset.X = 0
        End If
        If Me.txtOffsetY.Text.Length > 0 Then
            If IsNumeric(Me.txtOffsetY.Text) Then
                tmpLD.offset.Y = CSng(Me.txtOffsetY.Text)
            Else
                tmpLD.offset.Y = 0
            End If
        Else
            tmpLD.offset.Y = 0
        End If
        ' A clsFont is created only when none is present, so an existing Font object is reused and
        ' overwritten.
        If tmpLD.Font Is Nothing Then
            tmpLD.Font = New clsFont
        End If
        tmpLD.Font.Name = Me.lblFont.Font.Name
        tmpLD.Font.Bold = Me.lblFont.Font.Bold
        tmpLD.Font.Italic = Me.lblFont.Font.Italic
        tmpLD.Font.Strikeout = Me.lblFont.Font.Strikeout
        tmpLD.Font.Underline = Me.lblFont.Font.Underline
        tmpLD.Font.Color.SetColor(Me.lblFont.ForeColor)
        tmpLD.Font.Orientation = Me.numFontOrientation.Value
        tmpLD.Font.Size = Me.numTextSymbolSize.Value

        ' The horizontal mapping is mirrored: Left becomes Far and Right becomes Near. The
        ' vertical mapping is mirrored too: Top becomes Far and Bottom becomes Near. For example,
        ' TopLeft gives Far/Far and MiddleCenter gives Center/Center.
        Select Case Me.lblAligment.TextAlign
            Case ContentAlignment.BottomLeft
                tmpLD.Font.LineAlignment = StringAlignment.Near
                tmpLD.Font.Alignment = StringAlignment.Far
            Case ContentAlignment.BottomCenter
                tmpLD.Font.LineAlignment = StringAlignment.Near
                tmpLD.Font.Alignment = StringAlignment.Center
            Case ContentAlignment.BottomRight
                tmpLD.Font.LineAlignment = StringAlignment.Near
                tmpLD.Font.Alignment = StringAlignment.Near
            Case ContentAlignment.MiddleLeft
                tmpLD.Font.LineAlignment = StringAlignment.Center
                tmpLD.Font.Alignment = StringAlignment.Far
            Case ContentAlignment.MiddleCenter
                tmpLD.Font.LineAlignment = StringAlignment.Center
                tmpLD.Font.Alignment = StringAlignment.Center
            Case ContentAlignment.MiddleRight
                tmpLD.Font.LineAlignment = StringAlignment.Center
                tmpLD.Font.Alignment = StringAlignment.Near
            Case ContentAlignment.TopLeft
                tmpLD.Font.LineAlignment = StringAlignment.Far
                tmpLD.Font.Alignment = StringAlignment.Far
            Case ContentAlignment.TopCenter
                tmpLD.Font.LineAlignment = StringAlignment.Far
                tmpLD.Font.Alignment = StringAlignment.Center
            Case ContentAlignment.TopRight
                tmpLD.Font.LineAlignment = StringAlignment.Far
                tmpLD.Font.Alignment = StringAlignment.Near
        End Select
    End Sub

    ''' <summary>
    ''' Updates one feature; sColumns and index are passed on to the parser. If the style is not an
    ''' IGraphicObjectTextStyle, the cast throws and the error is logged, so only this feature is
    ''' skipped and the caller's loop goes on.
    ''' </summary>
    Private Sub FillLabelOfTextTableOfOneFeature(ByVal f As sellaTia.TypeLib.IFeature, ByVal sColumns() As String, ByVal index As Integer, ByVal sLD As unEdDeclare.structLabelDef, ByVal boolUpdateFont As Boolean, ByVal boolUpdateCoor As Boolean)
        Dim myPar As unEdParser
        Dim tmpValue As String
        Dim tmpStyle As IGraphicObjectStyle
        Dim iVertexCount As Integer
        Dim tmpvert As List(Of unEdPoint)
        Dim tmpOrientation As Single = 0

        Try
            myPar = New unEdParser
            'vyparsuj label
            tmpValue = Me.txtValue.Text.Trim
            ' The template is evaluated against this feature's DataRow, with column names resolved
            ' through sColumns.
            tmpValue = myPar.ParseExpression(tmpValue, sColumns, f.DataRow, Me.mTableName, index, False)
            'pokud je text prazdny, pak az tak zadny popisek nepotrebujem
            If tmpValue.Length < 1 Then Exit Sub

            tmpStyle = f.Style
            tmpvert = f.GraphicObject.Vertexes
            iVertexCount = 0

            ' The text is always written; the font and offset change only when their check boxes
            ' are ticked.
            CType(tmpStyle, IGraphicObjectTextStyle).Text = tmpValue

            If boolUpdateFont Then
                'nasatuju jen zname parametry, orientace se nastavi ze Source parametru
                tmpOrientation = CType(tmpStyle, IGraphicObjectTextStyle).Font.Orientation
                CType(tmpStyle, IGraphicObjectTextStyle).Font.Copy(sLD.Font)
                If sLD.Font.Orientation = -1.0! Then
                    CType(tmpStyle, IGraphicObjectTextStyle).Font.Orientation = tmpOrientation
                End If
            End If

            If boolUpdateCoor Then
                CType(tmpStyle, IGraphicObjectTextStyle).Offset = New PointF(sLD.offset.X, sLD.offset.Y)
            End If

            ' The changed style is assigned back through the feature's Style property once every
            ' change has been made.
            f.Style = tmpStyle
        Catch ex As Exception
            GlobalWriteError("unEdFrmTextTableLabel:FillLabelOfTextTableOfOneFeature", ex, "", "unEd")
        End Try
    End Sub
End Class
