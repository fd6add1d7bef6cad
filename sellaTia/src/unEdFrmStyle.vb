''' <summary>
''' Edits one graphic object style (point, edge, region or text) held in a working style object, and
''' writes it back to a table feature, to a table's default style, or only to the caller. Callers
''' either set TableName before FeatureIndex, because the setter reads the table name, or assign
''' GraphicObjectStyle directly. Both paths load the working style and call FillForm, which shows
''' only the group boxes for the style's feature type and runs the matching In methods to copy
''' values into the controls. On OK, the matching Out methods copy the controls back into the
''' working style, which is then applied to the named table's feature or default style, and the main
''' MDI form is redrawn. The owner-drawn lists preview each choice using the current color and width
''' controls and the shared objStyle drawing routines. With no table name the dialog works in
''' subtype mode, and the caller reads GraphicObjectStyle back after an OK result.
''' </summary>
Friend Class unEdFrmStyle
    ''' <summary>
    ''' Help provider whose navigator attributes are set up in the constructor.
    ''' </summary>
    Private hlp As HelpProvider
    Private _mTableName As String
    ''' <summary>
    ''' -1 selects the table's default style instead of a feature; together with an empty table name
    ''' it marks subtype editing, which allows a point size of zero.
    ''' </summary>
    Private _mFeatureIndex As Integer = -1
    ''' <summary>
    ''' Working style that the controls are loaded from and saved into; created once for the first
    ''' feature type it receives, then reused, with later styles loaded into it through Copy.
    ''' </summary>
    Private _mStyle As sellaTia.TypeLib.IGraphicObjectStyle
    ''' <summary>
    ''' Used only in the window title when no table name is set.
    ''' </summary>
    Private _mSubTypeName As String
    Private _mNoPixelsInMM As Double 'pocet pixelu v jednom mm


    Public Property TableName() As String
        Get
            TableName = _mTableName
        End Get
        Set(ByVal Value As String)
            _mTableName = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the index loads the working style from the table's feature at that index, or from
    ''' the table's DefaultStyle for -1, then refills the form; nothing is loaded when the table
    ''' name is empty or not a key of objTables, and values below -1 only store the index.
    ''' </summary>
    Public Property FeatureIndex() As Integer
        Get
            FeatureIndex = _mFeatureIndex
        End Get
        Set(ByVal Value As Integer)
            _mFeatureIndex = Value
            ' TableName must already be assigned, since its Length is read here.
            If _mTableName.Length > 0 Then
                If _mFeatureIndex > -1 Then
                    If objTables.ContainsKey(_mTableName) = True Then
                        ' The working instance is created from the source's feature type only on
                        ' first use; an existing instance is reused even if the new source has
                        ' another type.
                        If _mStyle Is Nothing Then _mStyle = CreateNewGraphicObjectStyle(objTables(_mTableName).Features(_mFeatureIndex).Style.FeatureType)
                        _mStyle.Copy(objTables(_mTableName).Features(_mFeatureIndex).Style)
                    End If
                ElseIf _mFeatureIndex = -1 Then
                    If objTables.ContainsKey(_mTableName) = True Then
                        If _mStyle Is Nothing Then _mStyle = CreateNewGraphicObjectStyle(objTables(_mTableName).DefaultStyle.FeatureType)
                        _mStyle.Copy(objTables(_mTableName).DefaultStyle)
                    End If
                End If
            End If
            ' Refill whenever a table name is set, so the title and controls follow the new index.
            If _mTableName.Length > 0 Then Me.FillForm()
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the working instance itself, so in subtype mode it carries the edited
    ''' values after OK. The setter loads a non-null value into the working style, creating it on
    ''' first use for the value's feature type; Nothing clears it, and FillForm then only resets the
    ''' layout and exits before touching the controls.
    ''' </summary>
    Public Property GraphicObjectStyle() As sellaTia.TypeLib.IGraphicObjectStyle
        Get
            GraphicObjectStyle = _mStyle
        End Get
        Set(ByVal Value As sellaTia.TypeLib.IGraphicObjectStyle)
            If Value IsNot Nothing Then
                If _mStyle Is Nothing Then _mStyle = CreateNewGraphicObjectStyle(Value.FeatureType)
                _mStyle.Copy(Value)
            Else
                _mStyle = Value
            End If
            Me.FillForm()
        End Set
    End Property

    Public Property SubTypeName() As String
        Get
            Return Me._mSubTypeName
        End Get
        Set(ByVal value As String)
            Me._mSubTypeName = value
        End Set
    End Property

    ''' <summary>
    ''' List contents are built once here from objStyle, so marks or line styles added to objStyle
    ''' later appear only in new instances of the dialog.
    ''' </summary>
    Public Sub New()
        ' Přidá inicializaci při volání InitializeComponent()
        InitializeComponent()
        Call SetHelpNavigatorAttributes(Me.hlp, Me)
        Call FillAllFormObjects()
        ' The field is set directly, skipping the FeatureIndex setter and its table lookup;
        ' subtype editing therefore needs the caller to set FeatureIndex to -1 afterwards.
        _mFeatureIndex = 0
        ' Pixel density is computed once and scales the mark and line previews in the DrawItem
        ' handlers.
        _mNoPixelsInMM = Get_NoPXInMM_X(Nothing)
    End Sub

    Private Sub unEdFrmStyle_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Control captions are translated at load; the title and OK caption are set separately in
        ' FillForm from localized items.
        Call UpdateLanguageOfForm(Me, False)
    End Sub

    Private Sub unEdFrmStyle_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Point size may be 0 only in subtype mode; otherwise the floor is 0.5, matching the
        ' replacement of 0 by 0.5 in PointStyle_Out.
        If _mTableName.Length = 0 And _mFeatureIndex = -1 Then
            Me.numPointSize.Minimum = 0
        Else
            Me.numPointSize.Minimum = 0.5
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' Each case runs the Out methods for the group boxes that FillForm showed for that
            ' feature type, so this Select and the one in FillForm must list the same methods per
            ' type.
            Select Case _mStyle.FeatureType
                Case sellaTia.TypeLib.enumFeatureType.Point
                    LineStyle_Out()
                    Call BrushStyle_Out()
                    Call PointStyle_Out()
                Case sellaTia.TypeLib.enumFeatureType.Edge
                    LineStyle_Out()
                Case sellaTia.TypeLib.enumFeatureType.Region
                    LineStyle_Out()
                    Call BrushStyle_Out()
                    Call DefaultDiamForRectEllipse_Out()
                Case sellaTia.TypeLib.enumFeatureType.enumText
                    Call TextStyle_Out()
            End Select

            ' Without a table name nothing is applied here; the caller picks up the working style
            ' through GraphicObjectStyle.
            If _mTableName.Length > 0 Then
                ' The main MDI form is found by name among the open forms so it can be redrawn
                ' after the style changes.
                Dim frmUnEd As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
                If _mFeatureIndex > -1 Then
                    If objTables.ContainsKey(_mTableName) = True Then
                        ' The feature, cast to clsFeature, receives the working style through
                        ' ApplyStyle; the redraw follows only when the table exists.
                        CType(objTables(_mTableName).Features(_mFeatureIndex), clsFeature).ApplyStyle(_mStyle)
                        frmUnEd.PublicRedrawAll(0, Nothing)
                    End If
                ElseIf _mFeatureIndex = -1 Then
                    If objTables.ContainsKey(_mTableName) = True Then
                        ' The table's current default style object is updated from the working
                        ' style and then assigned back to DefaultStyle.
                        Dim iStyle As sellaTia.TypeLib.IGraphicObjectStyle = objTables(_mTableName).DefaultStyle
                        iStyle.Copy(_mStyle)
                        objTables(_mTableName).DefaultStyle = iStyle
                    End If
                    ' Unlike the feature branch, this redraw runs even when the table name is not
                    ' in objTables.
                    frmUnEd.PublicRedrawAll(0, Nothing)
                End If
            End If

            ' DialogResult is set only after every step above succeeded; an exception skips it, is
            ' logged, and leaves the dialog open.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            ' Close is called explicitly only in subtype mode; with a table name the form ends
            ' here only when shown modally, where setting DialogResult closes it.
            If _mTableName.Length < 1 Then
                Me.Close()
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:cmdOK_Click", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Cancel leaves both the table and the caller's style unchanged, because nothing is written
    ''' back before OK.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FillAllFormObjects()
        Try
            Dim objItems As System.Windows.Forms.ListBox.ObjectCollection
            ' The pen dash list holds the numeric DashStyle values 0 to 4 as strings; the DrawItem
            ' handler and LineStyle_Out convert each string back to DashStyle with CType.
            objItems = Me.lstWinPenStyle.Items
            objItems.Clear()
            For i As Integer = 0 To 4
                objItems.Add(CStr(i))
            Next
            objItems = Nothing

            ' "-0" stands for no brush and "-1" for a solid fill, as BrushStyle_In, BrushStyle_Out
            ' and the DrawItem handler read them; every other entry is a numeric HatchStyle value
            ' in display order. The value 4 appears twice, and IndexOf in BrushStyle_In always
            ' selects its first occurrence.
            objItems = Me.lstBrushStyle.Items
            objItems.Clear()
            objItems.Add("-0")
            objItems.Add("-1")
            objItems.Add(CStr(3))
            objItems.Add(CStr(4))
            objItems.Add(CStr(20))
            objItems.Add(CStr(29))
            objItems.Add(CStr(21))
            objItems.Add(CStr(28))
            objItems.Add(CStr(30))
            objItems.Add(CStr(32))
            objItems.Add(CStr(31))
            objItems.Add(CStr(33))
            objItems.Add(CStr(38))
            objItems.Add(CStr(5))
            objItems.Add(CStr(42))
            objItems.Add(CStr(44))
            objItems.Add(CStr(43))
            objItems.Add(CStr(2))
            objItems.Add(CStr(0))
            objItems.Add(CStr(39))
            objItems.Add(CStr(50))
            objItems.Add(CStr(35))
            objItems.Add(CStr(4))
            objItems.Add(CStr(18))
            objItems.Add(CStr(25))
            objItems.Add(CStr(19))
            objItems.Add(CStr(24))
            objItems.Add(CStr(27))
            objItems.Add(CStr(26))
            objItems.Add(CStr(51))
            objItems.Add(CStr(6))
            objItems.Add(CStr(7))
            objItems.Add(CStr(8))
            objItems.Add(CStr(9))
            objItems.Add(CStr(10))
            objItems.Add(CStr(11))
            objItems.Add(CStr(12))
            objItems.Add(CStr(13))
            objItems.Add(CStr(14))
            objItems.Add(CStr(15))
            objItems.Add(CStr(16))
            objItems.Add(CStr(17))
            objItems.Add(CStr(41))
            objItems.Add(CStr(45))
            objItems.Add(CStr(49))
            objItems.Add(CStr(34))
            objItems.Add(CStr(48))
            objItems.Add(CStr(52))
            objItems.Add(CStr(47))
            objItems.Add(CStr(46))
            objItems.Add(CStr(1))
            objItems.Add(CStr(37))
            objItems.Add(CStr(40))
            objItems.Add(CStr(22))
            objItems.Add(CStr(23))
            objItems.Add(CStr(36))

            ' Mark list takes the StyleMarks keys in the dictionary's enumeration order; a missing
            ' or empty collection leaves the list empty.
            objItems = Me.lstUnEdMarkStyle.Items
            objItems.Clear()
            If objStyle.StyleMarks IsNot Nothing Then
                If objStyle.StyleMarks.Count > 0 Then
                    For Each item As KeyValuePair(Of String, sellaTia.Style.clsUnEdStyleMark) In objStyle.StyleMarks
                        objItems.Add(item.Key)
                    Next item
                End If
            End If
            objItems = Nothing

            ' The named line list gets the StyleLines keys first and then the StyleMultilines keys
            ' appended to the same list; lstUnEdPenStyle_DrawItem relies on this order, treating
            ' indices below StyleLines.Count as plain lines.
            objItems = Me.lstUnEdPenStyle.Items
            objItems.Clear()
            If objStyle.StyleLines IsNot Nothing Then
                If objStyle.StyleLines.Count > 0 Then
                    For Each line As KeyValuePair(Of String, sellaTia.Style.clsUnEdStyleLine) In objStyle.StyleLines
                        objItems.Add(line.Key)
                    Next line
                End If
            End If

            If objStyle.StyleMultilines IsNot Nothing Then
                If objStyle.StyleMultilines.Count > 0 Then
                    For Each line As KeyValuePair(Of String, sellaTia.Style.clsUnEdStyleMultiline) In objStyle.StyleMultilines
                        objItems.Add(line.Key)
                    Next line
                End If
            End If
            objItems = Nothing
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:FillAllFormObjects", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the title and OK caption, then parks every group box at Left 1000, beyond the widest
    ''' form width used below, and moves in only the boxes for the style's feature type before
    ''' loading them.
    ''' </summary>
    Private Sub FillForm()
        Try
            ' Title is the table description plus the feature's sellaTiaID, or plus a localized
            ' default marker for index -1, or the subtype name plus a subtype marker when no table
            ' is set.
            If _mTableName.Length > 0 Then
                If _mFeatureIndex > -1 Then
                    Me.Text = String.Format(UpdateLanguageOfItem("unEdFrmStyle.Text"), objTables(_mTableName).Description) & " (" & objTables(_mTableName).Features(_mFeatureIndex).sellaTiaID & ")"
                Else
                    Me.Text = String.Format(UpdateLanguageOfItem("unEdFrmStyle.Text"), objTables(_mTableName).Description) & " (" & UpdateLanguageOfItem("unEdFrmStyle.default") & ")"
                End If
            Else
                Me.Text = String.Format(UpdateLanguageOfItem("unEdFrmStyle.Text"), Me._mSubTypeName) & " (" & UpdateLanguageOfItem("unEdFrmStyle.subtype") & ")"
            End If

            ' The OK caption uses a different localized text in subtype mode, where nothing is
            ' applied to a table.
            If _mTableName.Length < 1 Then
                Me.cmdOK.Text = UpdateLanguageOfItem("unEdFrmStyle.cmdOK.text_ok")
            Else
                Me.cmdOK.Text = UpdateLanguageOfItem("unEdFrmStyle.cmdOK.Text")
            End If

            ' Resetting the layout first means that refilling for another feature type hides the
            ' boxes left visible by the previous type.
            Me.Height = 350
            Me.gbFontStyle.Left = 1000
            Me.gbFontStyle.Top = 12
            Me.gbPenStyle.Left = 1000
            Me.gbPenStyle.Top = 12
            Me.gbBrushStyle.Left = 1000
            Me.gbBrushStyle.Top = 12
            Me.gbUnEdMarkStyle.Left = 1000
            Me.gbUnEdMarkStyle.Top = 12
            Me.gbDefaultDiam.Left = 1000
            Me.gbDefaultDiam.Top = 272

            ' With no style only the reset layout remains; every In method below dereferences
            ' _mStyle.
            If Me._mStyle Is Nothing Then Exit Sub

            ' Example: Region places the pen box at 12, the brush box at 297 and the
            ' default-diameter box at 12, 272 below them, in a 455-wide form; Edge shows only the
            ' pen box in a 305-wide form.
            Select Case Me._mStyle.FeatureType
                Case sellaTia.TypeLib.enumFeatureType.Point
                    Me.gbUnEdMarkStyle.Left = 12
                    Me.gbPenStyle.Left = 160
                    Me.gbBrushStyle.Left = 445
                    Call LineStyle_In()
                    Call BrushStyle_In()
                    Call PointStyle_In()
                    Me.Width = 600
                Case sellaTia.TypeLib.enumFeatureType.Edge
                    Me.gbPenStyle.Left = 12
                    Call LineStyle_In()
                    Me.Width = 305
                Case sellaTia.TypeLib.enumFeatureType.Region
                    Me.gbPenStyle.Left = 12
                    Me.gbBrushStyle.Left = 297
                    Me.gbDefaultDiam.Left = 12
                    Call LineStyle_In()
                    Call BrushStyle_In()
                    Call DefaultDiamForRectEllipse_In()
                    Me.Width = 455
                Case sellaTia.TypeLib.enumFeatureType.enumText
                    Me.gbFontStyle.Left = 12
                    Call TextStyle_In()
                    Me.Width = 235
            End Select
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:FillForm", ex, "", "unEd")
        End Try
    End Sub

#Region "Element PointStyle"
    'objekt symbol pro vykreslení bodu
    Private Sub PointStyle_In()
        ' Selects the stored mark name and shows the diameter clamped to the point-size control's
        ' range, so an out-of-range diameter appears at the nearest limit.
        Try
            If _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Point Then
                Dim iStyle As sellaTia.TypeLib.IGraphicObjectPointStyle
                iStyle = _mStyle
                ' An empty mark name leaves the list selection as it was; a name not in the list
                ' selects the first mark.
                If iStyle.unEdPointStyle.Length > 0 Then
                    Dim index As Integer = Me.lstUnEdMarkStyle.Items.IndexOf(iStyle.unEdPointStyle)
                    If index < 0 Then index = 0
                    Me.lstUnEdMarkStyle.SelectedIndex = index
                    Me.lstUnEdMarkStyle.TopIndex = Me.lstUnEdMarkStyle.SelectedIndex
                End If

                ' Example: a stored diameter of 0 with the control minimum at 0.5 is shown as 0.5.
                Dim d As Decimal = iStyle.Diameter
                If d < Me.numPointSize.Minimum Then d = Me.numPointSize.Minimum
                If Me.numPointSize.Maximum < d Then d = Me.numPointSize.Maximum
                Me.numPointSize.Value = d
                iStyle = Nothing
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:PointStyle_In", ex, "", "unEd")
        End Try
    End Sub

    Private Sub PointStyle_Out()
        Try
            If _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Point Then
                Dim iStyle As sellaTia.TypeLib.IGraphicObjectPointStyle
                iStyle = _mStyle
                ' With no mark selected the style stores an empty mark name.
                If Me.lstUnEdMarkStyle.SelectedIndex > -1 Then
                    iStyle.unEdPointStyle = Me.lstUnEdMarkStyle.Items(Me.lstUnEdMarkStyle.SelectedIndex).ToString
                Else
                    iStyle.unEdPointStyle = String.Empty
                End If
                ' Outside subtype mode a size of zero is stored as 0.5, the same floor that Shown
                ' sets on the control.
                If _mTableName.Length = 0 And _mFeatureIndex = -1 Then
                    iStyle.Diameter = Me.numPointSize.Value
                Else
                    If Me.numPointSize.Value = 0 Then
                        iStyle.Diameter = 0.5
                    Else
                        iStyle.Diameter = Me.numPointSize.Value
                    End If
                End If
                iStyle = Nothing
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:PointStyle_Out", ex, "", "unEd")
        End Try
    End Sub
#End Region

#Region "Element LineStyle"
    Private Sub LineStyle_In()
        Try
            ' Point, edge and region styles all carry a pen, so one pen box serves all three. A
            ' non-empty named edge style selects the named list and its radio button; otherwise
            ' the Windows radio is checked and the pen's DashStyle number is looked up among "0"
            ' to "4", falling back to the first entry.
            If _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Point _
                OrElse _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Edge _
                OrElse _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Region Then
                Dim iStyle As sellaTia.TypeLib.IGraphicObjectEdgeStyle
                iStyle = _mStyle
                If iStyle.unEdEdgeStyle.Length > 0 Then
                    Me.rbPenStyleUnED.Checked = True
                    Me.rbPenStyleWin.Checked = False
                    Dim index As Integer = Me.lstUnEdPenStyle.Items.IndexOf(iStyle.unEdEdgeStyle)
                    If index < 0 Then index = 0
                    Me.lstUnEdPenStyle.SelectedIndex = index
                    Me.lstUnEdPenStyle.TopIndex = Me.lstUnEdPenStyle.SelectedIndex
                Else
                    Me.rbPenStyleUnED.Checked = False
                    Me.rbPenStyleWin.Checked = True
                    Dim index As Integer = Me.lstWinPenStyle.Items.IndexOf(CStr(CInt(iStyle.Pen.DashStyle)))
                    If index < 0 Then index = 0
                    Me.lstWinPenStyle.SelectedIndex = index
                    Me.lstWinPenStyle.TopIndex = Me.lstWinPenStyle.SelectedIndex
                End If

                ' The swatch color is rebuilt from the pen's alpha, red, green and blue
                ' components; the width is assigned without clamping.
                Me.picPenColor.BackColor = System.Drawing.Color.FromArgb(iStyle.Pen.Color.Alpha, iStyle.Pen.Color.Red, iStyle.Pen.Color.Green, iStyle.Pen.Color.Blue)
                Me.numPenWidth.Value = iStyle.Pen.Width
                iStyle = Nothing
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:LineStyle_In", ex, "", "unEd")
        End Try
    End Sub

    Private Sub LineStyle_Out()
        Try
            If _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Point _
                OrElse _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Edge _
                OrElse _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Region Then
                Dim iStyle As sellaTia.TypeLib.IGraphicObjectEdgeStyle
                iStyle = _mStyle
                Dim iPen As sellaTia.TypeLib.IPen = iStyle.Pen
                ' The named style wins when its radio is checked and a row is selected; choosing a
                ' Windows dash clears the named style so the dash takes effect. If neither radio
                ' has a selected row, the stored dash or name is kept while color and width are
                ' still written.
                If Me.rbPenStyleUnED.Checked = True AndAlso Me.lstUnEdPenStyle.SelectedIndex > -1 Then
                    iStyle.unEdEdgeStyle = Me.lstUnEdPenStyle.Items(Me.lstUnEdPenStyle.SelectedIndex).ToString
                ElseIf Me.rbPenStyleWin.Checked = True AndAlso Me.lstWinPenStyle.SelectedIndex > -1 Then
                    Me.rbPenStyleUnED.Checked = False
                    iPen.DashStyle = CType(Me.lstWinPenStyle.Items(Me.lstWinPenStyle.SelectedIndex), Drawing.Drawing2D.DashStyle)
                    iStyle.unEdEdgeStyle = String.Empty
                End If
                Call SetValueOfColor(Me.picPenColor.BackColor, iPen)
                iPen.Width = Me.numPenWidth.Value
                ' The edited pen is assigned back through Pen so the changes reach the style even
                ' if the getter handed out a separate object.
                iStyle.Pen = iPen
                iStyle = Nothing
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:LineStyle_Out", ex, "", "unEd")
        End Try
    End Sub

    Private Sub rbPenStyle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPenStyleWin.CheckedChanged, rbPenStyleUnED.CheckedChanged
        Try
            ' Each radio clears the other only when it becomes checked, so the resulting uncheck
            ' does not trigger a further change.
            If String.Equals(CType(sender, RadioButton).Name, "rbPenStyleWin") Then
                If Me.rbPenStyleWin.Checked = True Then Me.rbPenStyleUnED.Checked = False
            ElseIf String.Equals(CType(sender, RadioButton).Name, "rbPenStyleUnED") Then
                If Me.rbPenStyleUnED.Checked = True Then Me.rbPenStyleWin.Checked = False
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:rbPenStyle_CheckedChanged", ex, "", "unEd")
        End Try
    End Sub

    Private Sub numWinPenWidth_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numPenWidth.ValueChanged
        ' The dash previews are drawn with the current width and color, so the list is repainted
        ' whenever either changes.
        Me.lstWinPenStyle.Refresh()
    End Sub

    Private Sub picWinPenColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPenColor.Click
        Dim dg As New ColorDialog
        dg.Color = Me.picPenColor.BackColor
        If dg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        Me.picPenColor.BackColor = dg.Color
        Me.lstWinPenStyle.Refresh()
    End Sub

#End Region

#Region "Element BrushStyle"

    Private Sub BrushStyle_In()
        Try
            ' The back-color swatch is always shown opaque; transparency is carried by
            ' chkTransparent instead, which is checked for any back-color alpha other than 255.
            If _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Point _
                OrElse _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Region Then
                Dim iStyle As sellaTia.TypeLib.IGraphicObjectRegionStyle
                iStyle = _mStyle
                Me.picBrushStyleForeColor.BackColor = System.Drawing.Color.FromArgb(iStyle.Brush.ForeColor.Alpha, iStyle.Brush.ForeColor.Red, iStyle.Brush.ForeColor.Green, iStyle.Brush.ForeColor.Blue)
                Me.picBrushStyleBackColor.BackColor = System.Drawing.Color.FromArgb(255, iStyle.Brush.BackColor.Red, iStyle.Brush.BackColor.Green, iStyle.Brush.BackColor.Blue)
                If iStyle.Brush.BackColor.Alpha = 255 Then
                    Me.chkTransparent.Checked = False
                Else
                    Me.chkTransparent.Checked = True
                End If
                ' NoBrush and SolidColor map to the "-0" and "-1" rows; other types look up their
                ' HatchStyle number and fall back to row 0, which is "-0".
                If iStyle.Brush.Type = sellaTia.TypeLib.enumBrushType.NoBrush Then
                    Me.lstBrushStyle.SelectedIndex = Me.lstBrushStyle.Items.IndexOf("-0")
                ElseIf iStyle.Brush.Type = sellaTia.TypeLib.enumBrushType.SolidColor Then
                    Me.lstBrushStyle.SelectedIndex = Me.lstBrushStyle.Items.IndexOf("-1")
                Else
                    Dim index As Integer = Me.lstBrushStyle.Items.IndexOf(CStr(CInt(iStyle.Brush.HatchStyle)))
                    If index < 0 Then index = 0
                    Me.lstBrushStyle.SelectedIndex = index
                End If
                Me.lstBrushStyle.TopIndex = Me.lstBrushStyle.SelectedIndex
                iStyle = Nothing
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:BrushStyle_In", ex, "", "unEd")
        End Try
    End Sub

    Private Sub BrushStyle_Out()
        Try
            If _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Point _
                OrElse _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Region Then
                Dim iStyle As sellaTia.TypeLib.IGraphicObjectRegionStyle
                iStyle = _mStyle

                Dim iBrush As sellaTia.TypeLib.IBrush = iStyle.Brush
                ' With no row selected, the brush type and hatch stay as they were, but the colors
                ' are still written below.
                If Me.lstBrushStyle.SelectedIndex > -1 Then
                    Select Case Me.lstBrushStyle.Items(Me.lstBrushStyle.SelectedIndex).ToString
                        Case "-1"
                            iBrush.Type = sellaTia.TypeLib.enumBrushType.SolidColor
                        Case "-0"
                            iBrush.Type = sellaTia.TypeLib.enumBrushType.NoBrush
                        Case Else
                            iBrush.Type = sellaTia.TypeLib.enumBrushType.Hatched
                            ' The selected string is converted to HatchStyle by its numeric value.
                            iBrush.HatchStyle = CType(Me.lstBrushStyle.Items(Me.lstBrushStyle.SelectedIndex), Drawing.Drawing2D.HatchStyle)
                    End Select
                End If
                ' Both swatch colors are written before the alpha is overridden below, so the
                ' checkbox alone decides the back color's alpha.
                Call SetValueOfColor(Me.picBrushStyleForeColor.BackColor, iBrush, True)
                Call SetValueOfColor(Me.picBrushStyleBackColor.BackColor, iBrush, False)

                Dim iColorTemp As sellaTia.TypeLib.IColor = iBrush.BackColor
                ' Transparent stores TransparentAlphaValue, otherwise 255, which BrushStyle_In
                ' reads back as not transparent.
                If Me.chkTransparent.Checked = True Then
                    iColorTemp.Alpha = TransparentAlphaValue
                Else
                    iColorTemp.Alpha = 255
                End If
                iBrush.BackColor = iColorTemp
                iStyle.Brush = iBrush
                iStyle = Nothing
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:BrushStyle_Out", ex, "", "unEd")
        End Try
    End Sub

    Private Sub picBrushStyleForeColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBrushStyleForeColor.Click
        Dim dg As New ColorDialog
        dg.Color = Me.picBrushStyleForeColor.BackColor
        If dg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        Me.picBrushStyleForeColor.BackColor = dg.Color
        ' The hatch and solid previews use these swatch colors, so the list is repainted.
        Me.lstBrushStyle.Refresh()
    End Sub

    Private Sub picBrushStyleBackColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBrushStyleBackColor.Click
        Dim dg As New ColorDialog
        dg.Color = Me.picBrushStyleBackColor.BackColor
        If dg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        Me.picBrushStyleBackColor.BackColor = dg.Color
        Me.lstBrushStyle.Refresh()
    End Sub
#End Region

#Region "drawItem"
    Private Sub lstWinPenStyle_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstWinPenStyle.DrawItem
        ' Each row shows a horizontal line across its middle, drawn with the row's DashStyle and
        ' the current pen color and width.
        If e.Index < 0 Then Exit Sub
        Try
            Dim myPen As Pen
            Dim r As RectangleF
            ' Draw the background of the ListBox control for each item.
            e.DrawBackground()
            ' If the ListBox has focus, draw a focus rectangle around the selected item.
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then e.DrawFocusRectangle()
            r = e.Bounds
            ' The row shrinks by 1 pixel per side for the white field and by another 4 for the
            ' line, leaving a 5-pixel margin on each side.
            r.Inflate(-1, -1)
            e.Graphics.FillRectangle(Brushes.White, r)
            r.Inflate(-4, -4)
            myPen = New System.Drawing.Pen(Me.picPenColor.BackColor, Me.numPenWidth.Value)
            myPen.DashStyle = CType(Me.lstWinPenStyle.Items(e.Index), Drawing.Drawing2D.DashStyle)
            e.Graphics.DrawLine(myPen, r.Left, (r.Bottom + r.Top) / 2, r.Right, (r.Bottom + r.Top) / 2)
            myPen.Dispose()
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:lstWinPenStyle_DrawItem", ex, "", "unEd")
        End Try
    End Sub

    Private Sub lstBrushStyle_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstBrushStyle.DrawItem
        ' "-0" rows show only the white field, "-1" rows a solid fill in the back color, and the
        ' rest a hatch of the fore color on the back color, all taken from the current swatches.
        If e.Index < 0 Then Exit Sub
        Try
            Dim myBrush As Brush
            Dim r As RectangleF
            ' Draw the background of the ListBox control for each item.
            e.DrawBackground()
            ' If the ListBox has focus, draw a focus rectangle around the selected item.
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then e.DrawFocusRectangle()
            r = e.Bounds
            r.Inflate(-1, -1)
            e.Graphics.FillRectangle(Brushes.White, r)

            Select Case Me.lstBrushStyle.Items(e.Index).ToString
                Case "-0"
                    myBrush = Nothing
                Case "-1"
                    myBrush = New System.Drawing.SolidBrush(Me.picBrushStyleBackColor.BackColor)
                Case Else
                    myBrush = New System.Drawing.Drawing2D.HatchBrush(CType(Me.lstBrushStyle.Items(e.Index), System.Drawing.Drawing2D.HatchStyle), Me.picBrushStyleForeColor.BackColor, Me.picBrushStyleBackColor.BackColor)
            End Select

            If IsNothing(myBrush) = False Then
                r.Inflate(-4, -4)
                e.Graphics.FillRectangle(myBrush, r)
                myBrush.Dispose()
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:lstWinPenStyle_DrawItem", ex, "", "unEd")
        End Try
    End Sub

    Private Sub lstUnEdMarkStyle_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstUnEdMarkStyle.DrawItem
        ' Each row shows the mark name in brown near its top and the mark itself centred in the
        ' row, drawn by objStyle.DrawUnEdStyleMarkOnDC.
        If e.Index < 0 Then Exit Sub
        Try

            Dim r As RectangleF
            Dim s As String
            ' Draw the background of the ListBox control for each item.
            e.DrawBackground()

            ' If the ListBox has focus, draw a focus rectangle around the selected item.
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then e.DrawFocusRectangle()

            r = e.Bounds
            r.Inflate(-1, -1)
            e.Graphics.FillRectangle(Brushes.White, r)
            r.Inflate(-4, -4)

            s = Me.lstUnEdMarkStyle.Items(e.Index).ToString
            e.Graphics.DrawString(s, Me.Font, System.Drawing.Brushes.Brown, r.Left, r.Top - 5)

            ' Example: at 4 pixels per mm the size is 0.005 / 4 = 0.00125, and the later scale
            ' argument is 3 * 4 = 12.
            Dim size As Double = 0.005 / _mNoPixelsInMM
            objStyle.DrawUnEdStyleMarkOnDC( _
                                    e.Graphics, Me.lstUnEdMarkStyle.Items(e.Index).ToString, CInt((r.Right + r.Left) / 2), CInt((r.Bottom + r.Top) / 2), 0, _
                                    size, 1000, 3 * _mNoPixelsInMM, 0, 0, Nothing, False)
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:lstUnEdMarkStyle_DrawItem", ex, "", "unEd")
        End Try
    End Sub

    Private Sub lstUnEdPenStyle_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstUnEdPenStyle.DrawItem
        ' Each row shows the style name and a sample line drawn 5 pixels below the row's middle,
        ' beneath the text.
        If e.Index < 0 Then Exit Sub
        Try
            Dim r As RectangleF
            ' Draw the background of the ListBox control for each item.
            e.DrawBackground()
            ' If the ListBox has focus, draw a focus rectangle around the selected item.
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then e.DrawFocusRectangle()
            r = e.Bounds
            r.Inflate(-1, -1)
            e.Graphics.FillRectangle(Brushes.White, r)
            r.Inflate(-4, -4)

            Dim line() As Point
            ReDim line(1)
            line(0).X = CInt(r.Left)
            line(0).Y = CInt((r.Bottom + r.Top) / 2 + 5)
            line(1).X = CInt(r.Right)
            line(1).Y = CInt((r.Bottom + r.Top) / 2 + 5)
            Dim s As String
            s = Me.lstUnEdPenStyle.Items(e.Index).ToString
            e.Graphics.DrawString(s, Me.Font, System.Drawing.Brushes.Brown, r.Left, r.Top - 5)

            ' Example: at 4 pixels per mm the size is 0.3 / 4 = 0.075.
            Dim size As Double = 0.3 / _mNoPixelsInMM
            ' Indices below StyleLines.Count are plain line styles because FillAllFormObjects
            ' added them before the multiline keys; the rest go to the multiline drawer. Both
            ' receive the working style as an edge style.
            If e.Index < objStyle.StyleLines.Count Then
                objStyle.DrawUnEdStyleLineOnDC(e.Graphics, Me.lstUnEdPenStyle.Items(e.Index).ToString, line, size, 1000, _
                                                _mNoPixelsInMM, CType(_mStyle, TypeLib.IGraphicObjectEdgeStyle), TypeLib.enumGraphicObjectType.UsekObjekt, 0, Nothing)
            Else
                objStyle.DrawUnEdStyleMultiLineOnDC(e.Graphics, Me.lstUnEdPenStyle.Items(e.Index).ToString, line, size, 1000, _
                                                _mNoPixelsInMM, CType(_mStyle, TypeLib.IGraphicObjectEdgeStyle), TypeLib.enumGraphicObjectType.UsekObjekt, 0, Nothing)
            End If

        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:lstUnEdMarkStyle_DrawItem", ex, "", "unEd")
        End Try
    End Sub
#End Region

#Region "Element TextStyle"
    Private Sub picFontColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picFontColor.Click
        ' Only TextStyle_Out reads this swatch back; no preview list depends on it.
        Dim dg As New ColorDialog
        dg.Color = Me.picFontColor.BackColor
        If dg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        Me.picFontColor.BackColor = dg.Color
    End Sub

    Private Sub lblFont_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFont.Click
        ' Only the family and style from the dialog are kept: the label gets a 12-pixel version
        ' and the alignment preview a 16-pixel one, while the text size comes from
        ' numTextSymbolSize. TextStyle_Out reads the name and style flags back from lblFont.Font.
        Dim dg As New FontDialog
        Dim f As System.Drawing.Font
        dg.Font = Me.lblFont.Font
        dg.ShowColor = False
        If dg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        f = New System.Drawing.Font(dg.Font.FontFamily, 12, dg.Font.Style, GraphicsUnit.Pixel)
        Me.lblFont.Font = f
        Me.lblFont.Text = f.Name
        f = New System.Drawing.Font(dg.Font.FontFamily, 16, dg.Font.Style, GraphicsUnit.Pixel)
        Me.lblAligment.Font = f
    End Sub

    Private Sub lblAligment_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAligment.MouseUp
        ' The label is split into three equal columns and rows, so a click near its centre
        ' selects MiddleCenter.
        If e.Location.X < Me.lblAligment.ClientSize.Width / 3 Then 'levy cast
            ' Comparisons are strict, so a point exactly on a third boundary goes to the next
            ' column or row; for a width of 90, an X of 30 already falls in the centre column.
            If e.Location.Y < Me.lblAligment.ClientSize.Height / 3 Then 'nahore
                Me.lblAligment.TextAlign = ContentAlignment.TopLeft
            ElseIf e.Location.Y < Me.lblAligment.ClientSize.Height * 2 / 3 Then 'uprostred
                Me.lblAligment.TextAlign = ContentAlignment.MiddleLeft
            Else 'dole
                Me.lblAligment.TextAlign = ContentAlignment.BottomLeft
            End If
        ElseIf e.Location.X < Me.lblAligment.ClientSize.Width * 2 / 3 Then ' strede
            If e.Location.Y < Me.lblAligment.ClientSize.Height / 3 Then 'nahore
                Me.lblAligment.TextAlign = ContentAlignment.TopCenter
            ElseIf e.Location.Y < Me.lblAligment.ClientSize.Height * 2 / 3 Then 'uprostred
                Me.lblAligment.TextAlign = ContentAlignment.MiddleCenter
            Else 'dole
                Me.lblAligment.TextAlign = ContentAlignment.BottomCenter
            End If
        Else 'prava cast
            If e.Location.Y < Me.lblAligment.ClientSize.Height / 3 Then 'nahore
                Me.lblAligment.TextAlign = ContentAlignment.TopRight
            ElseIf e.Location.Y < Me.lblAligment.ClientSize.Height * 2 / 3 Then 'uprostred
                Me.lblAligment.TextAlign = ContentAlignment.MiddleRight
            Else 'dole
                Me.lblAligment.TextAlign = ContentAlignment.BottomRight
            End If
        End If
    End Sub

    Private Sub TextStyle_In()
        Try
            ' Loads font, color, orientation, size, text and alignment into the text controls; the
            ' preview labels use pixel fonts of 12 and 16, so only the name and style flags come
            ' from the stored font.
            If _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.enumText Then
                Dim iStyle As sellaTia.TypeLib.IGraphicObjectTextStyle
                iStyle = _mStyle
                Dim fs As FontStyle = System.Drawing.FontStyle.Regular
                ' A missing font is replaced by a new clsFont on the working style before its
                ' fields are read.
                If iStyle.Font Is Nothing Then iStyle.Font = New sellaTia.Style.clsFont
                If iStyle.Font.Bold = True Then fs = fs Or FontStyle.Bold
                If iStyle.Font.Italic = True Then fs = fs Or FontStyle.Italic
                If iStyle.Font.Underline = True Then fs = fs Or FontStyle.Underline
                If iStyle.Font.Strikeout = True Then fs = fs Or FontStyle.Strikeout
                Dim f As New Font(iStyle.Font.Name, 12, fs, GraphicsUnit.Pixel)
                Me.lblFont.Font = f
                Me.lblFont.Text = f.Name
                f = New Font(iStyle.Font.Name, 16, fs, GraphicsUnit.Pixel)
                Me.lblAligment.Font = f
                Me.picFontColor.BackColor = Color.FromArgb(iStyle.Font.Color.Alpha, iStyle.Font.Color.Red, iStyle.Font.Color.Green, iStyle.Font.Color.Blue)
                Dim d As Decimal = iStyle.Font.Orientation
                ' Orientation is shifted by one full turn at most to fit the control, so -90 is
                ' shown as 270 when it lies below the minimum.
                If d < Me.numFontOrientation.Minimum Then d = d + 360
                If Me.numFontOrientation.Maximum < d Then d = d - 360
                Me.numFontOrientation.Value = d
                ' Size is clamped to the control range rather than wrapped.
                d = iStyle.Font.Size
                If d < Me.numTextSymbolSize.Minimum Then d = Me.numTextSymbolSize.Minimum
                If Me.numTextSymbolSize.Maximum < d Then d = Me.numTextSymbolSize.Maximum
                Me.numTextSymbolSize.Value = d
                Me.txtTextSymbolPoint.Text = iStyle.Text
                ' LineAlignment picks the preview's row (Near bottom, Center middle, Far top) and
                ' Alignment picks its column (Near right, Center centre, Far left); TextStyle_Out
                ' applies the exact reverse, so a loaded alignment round-trips unchanged.
                If iStyle.Font.LineAlignment = StringAlignment.Near Then
                    If iStyle.Font.Alignment = StringAlignment.Near Then
                        Me.lblAligment.TextAlign = ContentAlignment.BottomRight
                    ElseIf iStyle.Font.Alignment = StringAlignment.Center Then
                        Me.lblAligment.TextAlign = ContentAlignment.BottomCenter
                    ElseIf iStyle.Font.Alignment = StringAlignment.Far Then
                        Me.lblAligment.TextAlign = ContentAlignment.BottomLeft
                    End If
                ElseIf iStyle.Font.LineAlignment = StringAlignment.Center Then
                    If iStyle.Font.Alignment = StringAlignment.Near Then
                        Me.lblAligment.TextAlign = ContentAlignment.MiddleRight
                    ElseIf iStyle.Font.Alignment = StringAlignment.Center Then
                        Me.lblAligment.TextAlign = ContentAlignment.MiddleCenter
                    ElseIf iStyle.Font.Alignment = StringAlignment.Far Then
                        Me.lblAligment.TextAlign = ContentAlignment.MiddleLeft
                    End If
                ElseIf iStyle.Font.LineAlignment = StringAlignment.Far Then
                    If iStyle.Font.Alignment = StringAlignment.Near Then
                        Me.lblAligment.TextAlign = ContentAlignment.TopRight
                    ElseIf iStyle.Font.Alignment = StringAlignment.Center Then
                        Me.lblAligment.TextAlign = ContentAlignment.TopCenter
                    ElseIf iStyle.Font.Alignment = StringAlignment.Far Then
                        Me.lblAligment.TextAlign = ContentAlignment.TopLeft
                    End If
                End If
                iStyle = Nothing
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:TextStyle_In", ex, "", "unEd")
        End Try
    End Sub

    Private Sub TextStyle_Out()
        Try
            ' Font name and style flags come from lblFont's font, which TextStyle_In and
            ' lblFont_Click keep current; the font object is changed in place on the working
            ' style.
            If _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.enumText Then
                Dim iStyle As sellaTia.TypeLib.IGraphicObjectTextStyle
                iStyle = _mStyle
                iStyle.Font.Name = Me.lblFont.Font.Name
                iStyle.Font.Bold = Me.lblFont.Font.Bold
                iStyle.Font.Italic = Me.lblFont.Font.Italic
                iStyle.Font.Strikeout = Me.lblFont.Font.Strikeout
                iStyle.Font.Underline = Me.lblFont.Font.Underline
                Call SetValueOfColor(Me.picFontColor.BackColor, iStyle.Font)
                iStyle.Font.Orientation = Me.numFontOrientation.Value
                iStyle.Font.Size = Me.numTextSymbolSize.Value
                iStyle.Text = Me.txtTextSymbolPoint.Text
                ' Example: TopLeft stores LineAlignment Far and Alignment Far, which TextStyle_In
                ' turns back into TopLeft.
                Select Case Me.lblAligment.TextAlign
                    Case ContentAlignment.BottomLeft
                        iStyle.Font.LineAlignment = StringAlignment.Near
                        iStyle.Font.Alignment = StringAlignment.Far
                    Case ContentAlignment.BottomCenter
                        iStyle.Font.LineAlignment = StringAlignment.Near
                        iStyle.Font.Alignment = StringAlignment.Center
                    Case ContentAlignment.BottomRight
                        iStyle.Font.LineAlignment = StringAlignment.Near
                        iStyle.Font.Alignment = StringAlignment.Near
                    Case ContentAlignment.MiddleLeft
                        iStyle.Font.LineAlignment = StringAlignment.Center
                        iStyle.Font.Alignment = StringAlignment.Far
                    Case ContentAlignment.MiddleCenter
                        iStyle.Font.LineAlignment = StringAlignment.Center
                        iStyle.Font.Alignment = StringAlignment.Center
                    Case ContentAlignment.MiddleRight
                        iStyle.Font.LineAlignment = StringAlignment.Center
                        iStyle.Font.Alignment = StringAlignment.Near
                    Case ContentAlignment.TopLeft
                        iStyle.Font.LineAlignment = StringAlignment.Far
                        iStyle.Font.Alignment = StringAlignment.Far
                    Case ContentAlignment.TopCenter
                        iStyle.Font.LineAlignment = StringAlignment.Far
                        iStyle.Font.Alignment = StringAlignment.Center
                    Case ContentAlignment.TopRight
                        iStyle.Font.LineAlignment = StringAlignment.Far
                        iStyle.Font.Alignment = StringAlignment.Near
                End Select
                iStyle = Nothing
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:TextStyle_Out", ex, "", "unEd")
        End Try
    End Sub

#End Region

#Region "DefaultDiamForRectEllipse"
    Private Sub DefaultDiamForRectEllipse_In()
        Try
            ' A positive diameter checks the box and shows its value; zero or less unchecks it and
            ' leaves the numeric control at its previous value.
            If _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Region Then
                Dim iStyle As sellaTia.TypeLib.IGraphicObjectRegionStyle
                iStyle = _mStyle
                If iStyle.Diameter > 0 Then
                    Me.chkDefaultDiam.Checked = True
                    Me.numDefaultDiam.Value = iStyle.Diameter
                Else
                    Me.chkDefaultDiam.Checked = False
                End If
                iStyle = Nothing
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:DefaultDiamForRectEllipse_In", ex, "", "unEd")
        End Try
    End Sub

    Private Sub DefaultDiamForRectEllipse_Out()
        Try
            If _mStyle.FeatureType = sellaTia.TypeLib.enumFeatureType.Region Then
                Dim iStyle As sellaTia.TypeLib.IGraphicObjectRegionStyle
                iStyle = _mStyle
                ' Unchecked stores 0, which DefaultDiamForRectEllipse_In reads back as unchecked.
                If Me.chkDefaultDiam.Checked = True Then
                    iStyle.Diameter = Me.numDefaultDiam.Value
                Else
                    iStyle.Diameter = 0
                End If
                iStyle = Nothing
            End If
        Catch ex As Exception
            Call GlobalWriteError("unEdFrmStyle:DefaultDiamForRectEllipse_Out", ex, "", "unEd")
        End Try
    End Sub
#End Region

End Class
