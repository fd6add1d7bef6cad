' Lists the subtypes of one feature table, lets the user edit each subtype's graphic style, add or
' remove subtype rows, and save changed styles to the related table. Setting FeatureTable calls
' PrepareDialogForDisplaying, which finds the "SUB_TYPE" relation, loads the style list and fills
' the list box. List position i stands for both style i and DataTable row i of the related table.
' cmdStyle changes only the in-memory style; cmdApply serialises the styles into the STYLE column,
' clears the feature's cached subtype styles and redraws an open MDI form.
Option Explicit On

Public Class unEdFrmSubTypeEdit

  Private hlp As HelpProvider

  ''' <summary>
  ''' Empty means no editable feature; PrepareDialogForDisplaying resets it to empty when no subtype
  ''' styles load, which turns cmdApply and ctxDelete into no-ops.
  ''' </summary>
  Private _mFeatureTable As String = String.Empty
  ''' <summary>
  ''' Relation from the feature table to its subtype table: rel_table holds the rows, rel_column the
  ''' numeric id and show_column the display text.
  ''' </summary>
  Private _mDataRelation As unEdDeclare.structDataRelations = New unEdDeclare.structDataRelations
  ''' <summary>
  ''' One style per list entry, index-aligned with lstList items and rel_table rows; Nothing while
  ''' no valid relation is loaded.
  ''' </summary>
  Private _mSubTypeStyles As List(Of sellaTia.TypeLib.IGraphicObjectStyle) = Nothing
  ''' <summary>
  ''' Read once in the constructor and reused by every DrawItem call for line width and scaling.
  ''' </summary>
  Private _mNoPixelsInMM As Double


  Public Sub New()
    MyBase.New()
    ' This call is required by the designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    unEdMain.SetHelpNavigatorAttributes(hlp, Me)

    _mNoPixelsInMM = unEdMain.Get_NoPXInMM_X(Nothing)
  End Sub

  Public Property FeatureTable() As String
    Set(ByVal Value As String)
      _mFeatureTable = Value
      ' Rebuilding reloads _mSubTypeStyles, so style edits not yet applied are discarded.
      PrepareDialogForDisplaying()
    End Set
    Get
      Return _mFeatureTable
    End Get
  End Property

  Private Sub unEdFrmSubTypeEdit_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    unEdLanguage.UpdateLanguageOfForm(Me, False)
    unEdLanguage.UpdateControl(Me.Name, (Me.ContextMenuStrip1))
  End Sub

  Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
    Dim _dataStyle As Byte()
    Dim _dataCurrent As Byte()

    Try
      If _mFeatureTable.Length > 0 AndAlso _mSubTypeStyles IsNot Nothing AndAlso Me._mSubTypeStyles.Count > 0 Then
        ' uloznim zmeny do databaze
        For i As Integer = 0 To _mSubTypeStyles.Count - 1
          ' odpovidajicim zaznamum 
          _dataStyle = unEdFeatures.GetByteArrayFromGraphicObjectStyle(_mSubTypeStyles(i))
          ' Row i is paired with style i; a DBNull STYLE is always filled with the current style.
          If unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.Rows(i).Item("STYLE").GetType Is GetType(DBNull) Then
            unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.Rows(i).Item("STYLE") = _dataStyle
          Else
            _dataCurrent = CType(unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.Rows(i).Item("STYLE"), Byte())
            ' Assigns only when the serialised bytes differ, leaving rows with unchanged styles
            ' untouched.
            If ByteArraysAreEquals(_dataStyle, _dataCurrent) = False Then
              unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.Rows(i).Item("STYLE") = _dataStyle
            End If
          End If
        Next i
        ' zrusim cache styly u featury, nove se budou nacitat
        unEdDeclare.objTables.Item(_mFeatureTable).RefreshSubTypeStyles()

        ' pokud je otevrene nejake okno, tak spustim prekresleni (pokud je otevreno okno s aktualni feature, bude se prekreslovat jen ono 
        If My.Application.OpenForms.Count > 0 Then
          ' Exit For limits the redraw to the first open unEdMDIForm; with none open, nothing is
          ' redrawn.
          For Each staticForm As unEdMDIForm In My.Application.OpenForms.OfType(Of unEdMDIForm)()
            staticForm.PublicRedrawAll(0, Nothing)
            Exit For
          Next staticForm
        End If
      End If
    Catch ex As Exception
      ' Errors are only logged; rows written before the failure stay changed.
      unEdMain.GlobalWriteError("unEdFrmSubTypeEdit:cmdApply_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub cmdStyle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStyle.Click
    Dim _dlg As sellaTia.unEdFrmStyle
    ' With no selection the button does nothing.
    If Me.lstList.SelectedIndex > -1 Then
      _dlg = New sellaTia.unEdFrmStyle
      _dlg.TableName = ""
      _dlg.SubTypeName = Me.lstList.Items(Me.lstList.SelectedIndex).ToString
      _dlg.GraphicObjectStyle = _mSubTypeStyles.Item(Me.lstList.SelectedIndex)
      _dlg.FeatureIndex = -1
      If _dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ' The edited style is copied into the existing list entry, so it reaches the database only
        ' when cmdApply runs.
        _mSubTypeStyles.Item(Me.lstList.SelectedIndex).Copy(_dlg.GraphicObjectStyle)
        ' vynutim preceni item na hodnota nastaveni v _dlg.GraphicObjectStyle
        Me.lstList.Refresh()
      End If
      ' The style dialog is disposed whichever button closed it.
      _dlg.Dispose()
      _dlg = Nothing
    End If
  End Sub

  Private Sub lstList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstList.SelectedIndexChanged
    Try
      If Me.lstList.SelectedIndex > -1 Then
        ' The selected list index is used directly as the row index in the related table.
        Me.txtRelColumn.Text = unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.Rows(Me.lstList.SelectedIndex).Item(_mDataRelation.rel_column).ToString
        Me.txtShowColumn.Text = unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.Rows(Me.lstList.SelectedIndex).Item(_mDataRelation.show_column).ToString
      End If
    Catch ex As Exception
      unEdMain.GlobalWriteError("unEdFrmSubTypeEdit:lstList_SelectedIndexChanged", ex, "", "unEd")
    End Try
  End Sub

  Private Sub lstList_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lstList.MouseUp
    Try
      If e.Button = Windows.Forms.MouseButtons.Right Then
        ' The menu opens at the click point, given in list-box coordinates.
        Me.ContextMenuStrip1.Show(Me.lstList, e.Location)
      End If
    Catch ex As Exception
      unEdMain.GlobalWriteError("unEdFrmSubTypeEdit:lstList_MouseUp", ex, "", "unEd")
    End Try
  End Sub

  ''' <summary>
  ''' Owner-draw handler: paints a style sample in roughly the left 50 pixels of the item and the
  ''' subtype name from 60 pixels in.
  ''' </summary>
  Private Sub lstList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
    Dim _wordBreakForm As System.Drawing.StringFormat
    Dim _wordBreakTextField As RectangleF

    Dim _ptsArray() As Point
    Dim _lineWidth As Double

    If e.Index >= 0 Then
      Try
        e.DrawBackground()
        If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
          e.DrawFocusRectangle()
        End If

        Dim _boundRectangle As Rectangle = e.Bounds
        ' Shrinking by one pixel keeps the white fill from covering the focus rectangle drawn just
        ' before.
        _boundRectangle.Inflate(-1, -1)
        e.Graphics.FillRectangle(Brushes.White, _boundRectangle)

        ' For example, with 4 pixels per millimetre this gives 0.3 / 4 = 0.075.
        _lineWidth = 0.3 / _mNoPixelsInMM
        ' The branch follows the feature table's type, so each style must be castable to the
        ' matching Point, Edge or Region style interface.
        Select Case unEdDeclare.objTables(_mFeatureTable).FeatureType
          Case sellaTia.TypeLib.enumFeatureType.Point
            ReDim _ptsArray(0)
            _ptsArray(0).X = 25
            ' Vertical centre of the item; Top 20 and Bottom 40 give Y = 30.
            _ptsArray(0).Y = CInt((_boundRectangle.Bottom + _boundRectangle.Top) / 2.0)
            unEdGraphicObject.RedrawFeature_Point(e.Graphics, _
              CType(_mSubTypeStyles.Item(e.Index), sellaTia.TypeLib.IGraphicObjectPointStyle), _
              unEdGraphicObject.GetDefaultGraphicObjectType(_mSubTypeStyles(e.Index).FeatureType), _
              _ptsArray, _lineWidth, 1000, _mNoPixelsInMM, True)
          Case sellaTia.TypeLib.enumFeatureType.Edge
            ' A horizontal line from x 5 to x 50 at the item's vertical centre.
            ReDim _ptsArray(1)
            _ptsArray(0).X = 5
            _ptsArray(0).Y = CInt((_boundRectangle.Bottom + _boundRectangle.Top) / 2.0)
            _ptsArray(1).X = 50
            _ptsArray(1).Y = CInt((_boundRectangle.Bottom + _boundRectangle.Top) / 2.0)
            unEdGraphicObject.RedrawFeature_Polyline(e.Graphics, _
              CType(_mSubTypeStyles.Item(e.Index), sellaTia.TypeLib.IGraphicObjectEdgeStyle), _
              unEdGraphicObject.GetDefaultGraphicObjectType(_mSubTypeStyles(e.Index).FeatureType), _
              _ptsArray, _lineWidth, 1000, _mNoPixelsInMM, False, True, False)
          Case sellaTia.TypeLib.enumFeatureType.Region
            ' A rectangle from x 5 to x 50, inset 5 pixels from the top and bottom of the item.
            ReDim _ptsArray(3)
            _ptsArray(0).X = 5
            _ptsArray(0).Y = _boundRectangle.Top + 5
            _ptsArray(1).X = 50
            _ptsArray(1).Y = _boundRectangle.Top + 5
            _ptsArray(2).X = 50
            _ptsArray(2).Y = _boundRectangle.Bottom - 5
            _ptsArray(3).X = 5
            _ptsArray(3).Y = _boundRectangle.Bottom - 5

            unEdGraphicObject.RedrawFeature_Polygon(e.Graphics, _
              CType(_mSubTypeStyles.Item(e.Index), sellaTia.TypeLib.IGraphicObjectRegionStyle), _
              unEdGraphicObject.GetDefaultGraphicObjectType(_mSubTypeStyles(e.Index).FeatureType), _
              _ptsArray, _lineWidth, 1000, _mNoPixelsInMM, True)
        End Select

        Dim _text As String = Me.lstList.Items.Item(e.Index).ToString

        ' Starts 60 pixels in so the text clears the sample drawn at x 5 to 50.
        _wordBreakTextField = System.Drawing.RectangleF.FromLTRB(e.Bounds.Left + 60, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Bottom - 2)

        ' vlastnosti pro vypis textu datove polozky
        _wordBreakForm = New System.Drawing.StringFormat
        _wordBreakForm.Alignment = System.Drawing.StringAlignment.Near
        _wordBreakForm.LineAlignment = System.Drawing.StringAlignment.Center
        ' Long names are cut with an ellipsis instead of wrapping past the item.
        _wordBreakForm.Trimming = System.Drawing.StringTrimming.EllipsisCharacter

        e.Graphics.DrawString(_text, Me.Font, Brushes.Black, _wordBreakTextField, _wordBreakForm)
        _wordBreakForm.Dispose()
      Catch ex As Exception
        unEdMain.GlobalWriteError("unEdFrmSubTypeEdit:lstList_DrawItem", ex, "", "unEd")
      End Try
    End If
  End Sub

  Private Sub ctxNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxNew.Click
    Dim _newRow As DataRow
    Dim _newId As Object
    Dim _dataStyle As Byte()

    Try
      ' vlozim novy radek
      _newRow = unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.NewRow
      ' doplnim mu nejaka data
      _newId = unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.Compute(String.Format("Max({0})", _mDataRelation.rel_column), "")
      If _newId Is DBNull.Value Then _newId = 0
      _newRow.Item(_mDataRelation.rel_column) = Convert.ToInt32(_newId) + 1
      ' The localised caption receives the same id as the row.
      _newRow.Item(_mDataRelation.show_column) = String.Format(unEdLanguage.UpdateLanguageOfItem("unEdFrmSubTypeEdit.new_subtype"), CInt(_newId) + 1)
      ' New subtypes start with the feature table's default style.
      _dataStyle = unEdFeatures.GetByteArrayFromGraphicObjectStyle(unEdDeclare.objTables.Item(_mFeatureTable).DefaultStyle)
      _newRow.Item("STYLE") = _dataStyle
      ' The row enters the DataTable at once, not on cmdApply.
      unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.Rows.Add(_newRow)
      ' Rebuilding drops unapplied style edits and picks up the new row together with its style.
      PrepareDialogForDisplaying()
      ' The added row is appended last, so the last list entry is the new subtype.
      Me.lstList.SelectedIndex = Me.lstList.Items.Count - 1 ' vyberu posledni polozku
    Catch ex As Exception
      unEdMain.GlobalWriteError("unEdFrmSubTypeEdit:ctxNew_Click", ex, "", "unEd")
    End Try
  End Sub

  Private Sub ctxDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxDelete.Click
    Try
      If _mFeatureTable.Length > 0 AndAlso _
        Me.lstList.Items.Count > 0 AndAlso Me.lstList.SelectedIndex > -1 Then

        ' The row at the selected index is removed from the collection at once, independent of
        ' cmdApply.
        unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.Rows.RemoveAt(Me.lstList.SelectedIndex)
        PrepareDialogForDisplaying()

      End If
    Catch ex As Exception
      unEdMain.GlobalWriteError("unEdFrmSubTypeEdit:ctxDelete_Click", ex, "", "unEd")
    End Try
  End Sub

  ''' <summary>
  ''' Rebuilds all dialog state from _mFeatureTable; called on setting the feature, after adding and
  ''' after deleting.
  ''' </summary>
  Private Sub PrepareDialogForDisplaying()
    Dim _relDataRelation As unEdDeclare.structDataRelations

    Try
      Me.lstList.Items.Clear()
      ' State is reset first, so any failed lookup leaves the dialog empty, without a stale
      ' relation.
      _mDataRelation = New unEdDeclare.structDataRelations
      _mSubTypeStyles = Nothing
      Me.Text = String.Format(unEdLanguage.UpdateLanguageOfItem("unEdFrmSubTypeEdit.feature_no_subtype"), unEdDeclare.objTables.Item(_mFeatureTable).Description)
      If _mFeatureTable.Length > 0 AndAlso unEdDeclare.objDataRelations.Count > 0 Then
        _relDataRelation = unEdFeatures.GetDataRelation(_mFeatureTable, "SUB_TYPE")
        ' A relation counts only if its source is this feature table and its related table is
        ' loaded.
        If String.Equals(_relDataRelation.src_table, _mFeatureTable) AndAlso unEdDeclare.objTables.ContainsKey(_relDataRelation.rel_table) Then
          _mDataRelation = _relDataRelation
          _mSubTypeStyles = unEdFeatures.GetListOfSubTypeStyleDefinitions(_mDataRelation)
          If _mSubTypeStyles IsNot Nothing AndAlso _mSubTypeStyles.Count > 0 Then
            For i As Integer = 0 To _mSubTypeStyles.Count - 1
              ' The display text comes from row i, relying on the style list order matching the
              ' row order.
              Me.lstList.Items.Add(unEdDeclare.objTables.Item(_mDataRelation.rel_table).DataTable.Rows(i).Item(_mDataRelation.show_column))
            Next i
            Me.Text = String.Format(unEdLanguage.UpdateLanguageOfItem("unEdFrmSubTypeEdit.feature_subtypes"), unEdDeclare.objTables.Item(_mFeatureTable).Description, _mFeatureTable)
            ' Selecting the first entry raises SelectedIndexChanged, which fills the two text
            ' boxes.
            Me.lstList.SelectedIndex = 0
          End If
        End If
      End If
      ' The name is cleared so later handlers treat the dialog as having no feature.
      If _mSubTypeStyles Is Nothing Then
        ' neni to featura, kterou umim editovat a proto smazu jeji nazev
        _mFeatureTable = String.Empty
      End If
    Catch ex As Exception
      unEdMain.GlobalWriteError("unEdFrmSubTypeEdit:PrepareDialogForDisplaying", ex, "", "unEd")
    End Try
  End Sub


  ''' <summary>
  ''' Compares lengths first, then byte by byte, stopping at the first difference; arrays of length
  ''' 3 and 4 give False without a loop.
  ''' </summary>
  Private Function ByteArraysAreEquals(ByVal data_1() As Byte, ByVal data_2() As Byte) As Boolean
    Dim _result As Boolean = True

    If data_1.Length = data_2.Length Then
      For i As Integer = 0 To data_1.Length - 1
        If data_1(i) <> data_2(i) Then
          _result = False
          Exit For
        End If
      Next i
    Else
      _result = False
    End If

    Return _result
  End Function

End Class
