' Loads named drawing styles (marks, multi-marks, lines and multi-lines) from an XML file in the
' user's application-data folder into four module-level dictionaries, then draws them onto a
' Graphics surface at given points or along given polylines. CreateInstanceOfUnEdService must run
' first, because loading reads the folder path and localized messages through unEdService, and
' GlobalWriteError reports nothing until that object exists. LoadXMLStyleDefinitionFile must run
' before any Draw routine, because those routines call ContainsKey on the dictionaries and fail
' while they are Nothing. Line and multi-line drawing reuse mark drawing: every with_mark entry
' ends in DrawUnEdStyleMarkOnDC, which draws a mark's circles, shapes and polylines scaled,
' shifted and optionally rotated. The Save functions build pen, brush, colour and point XML
' elements with the same element and attribute names the loaders read, and the last region turns a
' drawn feature into a new mark primitive.
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Windows.Forms
Imports sellaTia.TypeLib


Module unEdStyleMain
    'THE global variable which can be used by all procedures inside the class and which references this actual unEded instance

    Friend unEdService             'this global "variable" references the unEd application interface - created by late binding

    ''' <summary>
    ''' Each dictionary is keyed by the style's "name" attribute. Loading replaces all four with new
    ''' instances, so lookups only ever see the result of the last load.
    ''' </summary>
    Friend StyleMarks As Dictionary(Of String, clsUnEdStyleMark) = Nothing 'list of the mark styles - from XML document
    Friend StyleMultiMarks As Dictionary(Of String, clsUnEdStyleMultiMark) = Nothing 'list of the multi mark styles - from XML document
    Friend StyleLines As Dictionary(Of String, clsUnEdStyleLine) = Nothing 'list of the line styles - from XML document
    Friend StyleMultilines As Dictionary(Of String, clsUnEdStyleMultiline) = Nothing 'list of the multi line styles - from XML document

    ''' <summary>
    ''' Integer.MaxValue means "property not set". DrawUnEdStyleWithMarkOnDC compares a with_mark
    ''' Interval against it to choose between one mark and repeated marks.
    ''' </summary>
    Friend Const NULL_VALUE As Integer = Integer.MaxValue  'used as default values to define that one property is not set

#Region "unEd application"
    ''' <summary>
    ''' Creates unEdService once by loading the assembly named "sellaTia" and instantiating the
    ''' first type whose short name is exactly "unEdServis". If no type matches, the field stays
    ''' Nothing and no message appears.
    ''' </summary>
    Public Sub CreateInstanceOfUnEdService()
        Try
            ' The Nothing check makes repeat calls harmless, because an existing service is kept.
            If IsNothing(unEdService) Then
                Dim unEdAsm As System.Reflection.Assembly = Assembly.Load("sellaTia")
                If unEdAsm IsNot Nothing Then
                    Dim types As Type() = unEdAsm.GetTypes
                    For Each t As Type In types
                        If String.Equals(t.Name, "unEdServis") Then
                            unEdService = Activator.CreateInstance(t)
                            Exit For
                        End If
                    Next
                    ' Setting the variable to Nothing only drops this local reference, and the
                    ' loaded assembly stays in the process.
                    unEdAsm = Nothing
                Else
                    MessageBox.Show("unEd.unEdServis not available", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            ' A message box appears only when creation failed. The GlobalWriteError call after it
            ' is then a no-op, since it reports only through the service that could not be
            ' created.
            If unEdService Is Nothing Then
                MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            GlobalWriteError("unEdObvebexMain:CreateInstanceOfUnEdService", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sends an error to the service under the component tag "unEd.Style", together with the
    ''' caller's procedure name and optional extra text. Before unEdService exists, errors are
    ''' dropped without any trace.
    ''' </summary>
    Friend Sub GlobalWriteError(ProcedureName As String, ex As Exception, Optional AddInfo As String = "")
        'this is the global error handler
        If unEdService IsNot Nothing Then
            unEdService.ReportError("unEd.Style", ProcedureName, ex, AddInfo)
        End If
    End Sub

#End Region

#Region "UNED STYLE XML"
    ''' <summary>
    ''' Rebuilds the four style dictionaries from unEdStyle.xml. A missing file leaves them empty
    ''' but non-Nothing, and a wrong root element shows a localized message and leaves them empty.
    ''' Any exception is logged and stops the load, and the dictionaries keep whatever was added
    ''' before it.
    ''' </summary>
    Friend Sub LoadXMLStyleDefinitionFile()
        Try
            ' This line runs before the dictionaries are replaced. If unEdService is Nothing the
            ' call throws here, and the dictionaries keep their previous values, which may still
            ' be Nothing.
            Dim user_app_data_path As String = unEdService.GetDirectoryName_SpecialFolderApplicationData
            Dim filename As String = My.Computer.FileSystem.CombinePath(user_app_data_path, "unEdStyle.xml")

            ' The dictionaries are recreated before the file check so that drawing code can call
            ' ContainsKey even when no file exists.
            StyleMarks = New Dictionary(Of String, clsUnEdStyleMark)
            StyleMultiMarks = New Dictionary(Of String, clsUnEdStyleMultiMark)
            StyleLines = New Dictionary(Of string,clsUnEdStyleLine)
            StyleMultilines = New Dictionary(Of string,clsUnEdStyleMultiline)
            If My.Computer.FileSystem.FileExists(filename) Then
                Dim xml_document As Xml.XmlDocument = New Xml.XmlDocument
                xml_document.Load(filename)
                Dim xml_root As Xml.XmlNode = xml_document.DocumentElement()

                ' The root element name is compared case-sensitively, and only "uned_style" is
                ' accepted. The localized message text gets the file name and a line break as its
                ' format arguments.
                If Not String.Equals(xml_root.Name, "uned_style") Then
                    MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.message.file_drawing_style_fail"), filename, vbCrLf), unEdService.GetLanguageCorrectTextOfItem("unEd.message.error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                Dim node As Xml.XmlNode
                Dim uname As String
                For i As Integer = 0 To xml_root.ChildNodes.Count - 1
                    ' Section names are upper-cased, so "marks", "Marks" and "MARKS" all match.
                    ' Child lookups inside each style use XPath names, which stay case-sensitive.
                    uname = UCase(xml_root.ChildNodes.Item(i).Name)
                    Select Case uname
                        Case "MARKS"

                            node = xml_root.ChildNodes.Item(i)
                            for j As Integer = 0 To node.ChildNodes.Count - 1
                                Dim Mark As clsUnEdStyleMark = LoadElementMARK(node.ChildNodes.Item(j))
                                ' Dictionary.Add throws on a repeated name. The outer Catch takes
                                ' that exception, so a duplicate name ends the whole load at that
                                ' point, and later entries and sections are not read.
                                If Mark IsNot Nothing Then StyleMarks.Add(Mark.Name, Mark)
                            Next
                        Case "MULTIMARKS"
                            node = xml_root.ChildNodes.Item(i)
                            for j As Integer = 0 To node.ChildNodes.Count - 1
                                Dim Multimark As clsUnEdStyleMultiMark = LoadElementMULTIMARK(node.ChildNodes.Item(j))
                                If Multimark IsNot Nothing Then StyleMultiMarks.Add(Multimark.Name, Multimark)
                            Next
                        Case "LINES"
                            node = xml_root.ChildNodes.Item(i)
                            for j As Integer = 0 To node.ChildNodes.Count - 1
                                Dim Line As clsUnEdStyleLine = LoadElementLINE(node.ChildNodes.Item(j))
                                If Line IsNot Nothing Then StyleLines.Add(Line.Name, Line)
                            Next 
                        Case "MULTILINES"
                            node = xml_root.ChildNodes.Item(i)
                            for j As Integer = 0 To node.ChildNodes.Count - 1
                                Dim Multiline As clsUnEdStyleMultiline = LoadElementMULTILINE(node.ChildNodes.Item(j))
                                If Multiline IsNot Nothing Then StyleMultilines.Add(Multiline.Name, Multiline)
                            Next
                    End Select
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadXMLStyleDefinitionFile", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one mark from an XML element: its name, its font_color, and a definition made of an
    ''' origin and lists of circle, shape and polyline primitives. If an exception occurs after
    ''' construction, the partly filled mark is still returned, so the caller adds it.
    ''' </summary>
    Private Function LoadElementMARK(root As Xml.XmlNode) As clsUnEdStyleMark
        Dim mMark As clsUnEDStyleMark = Nothing
        Try
            ' Exit Function returns the current value of mMark, which is still Nothing at this
            ' point.
            If (root Is Nothing) Then Exit Function
            mMark = New clsUnEDStyleMark

            mMark.Name = GetElementAttributeValue(root, "name")
            Dim element As Xml.XmlNode
            ' When there is no font_color child, element is Nothing and LoadElementCOLOR returns a
            ' default clsColor.
            element = root.SelectSingleNode("font_color")
            mMark.FontColor = LoadElementCOLOR(element)
            element = root.SelectSingleNode("definition")
            ' Without a definition child, the mark keeps whatever Definition its constructor set
            ' up. The draw routine checks Definition for Nothing before it uses it.
            If Not IsNothing(element) Then
                Dim node As Xml.XmlNode = element.SelectSingleNode("origin")
                If node IsNot Nothing Then
                    mMark.Definition.Origin = LoadElementPOINT(node)
                End If
                ' The XPath "circle" matches only direct children with that exact name, in
                ' document order.
                Dim element_list As Xml.XmlNodeList = element.SelectNodes("circle")
                Dim n As Integer = element_list.Count
                If n > 0 Then
                    n -= 1
                    For i As Integer = 0 To n
                        Dim circle As clsUnEDStyleCircle = LoadElementCIRCLE(element_list.Item(i))
                        If circle IsNot Nothing Then
                            ' Position is the index within this primitive's own list. Circles,
                            ' shapes and polylines each count from 0, and DrawUnEdStyleMarkOnDC
                            ' uses these numbers to order the drawing.
                            circle.Position = i
                            mMark.Definition.CircleList.Add(circle)
                        End If
                    Next
                End If
                element_list = element.SelectNodes("shape")
                n = element_list.Count
                If n > 0 Then
                    n -= 1
                    For i As Integer = 0 To n
                        Dim shape As clsUnEDStyleShape = LoadElementSHAPE(element_list.Item(i))
                        If shape IsNot Nothing Then
                            shape.Position = i
                            mMark.Definition.ShapeList.Add(shape)
                        End If
                    Next
                End If
                element_list = element.SelectNodes("polyline")
                n = element_list.Count
                If n > 0 Then
                    n -= 1
                    For i As Integer = 0 To n
                        Dim polyline As clsUnEDStylePolyline = LoadElementPOLYLINE(element_list.Item(i))
                        If polyline IsNot Nothing Then
                            polyline.Position = i
                            mMark.Definition.PolylineList.Add(polyline)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementMARK", ex)
        End Try
        Return mMark
    End Function
    ''' <summary>
    ''' Builds a multi-mark from its name, font_color and with_mark children. Unlike the mark, line
    ''' and multi-line loaders, this one returns Nothing when an exception occurs, so a failing
    ''' entry is skipped rather than added in part.
    ''' </summary>
    Private Function LoadElementMULTIMARK(root As Xml.XmlNode) As clsUnEDStyleMultiMark
        Try
            If (root Is Nothing) Then Return Nothing
            Dim mMultiMark As New clsUnEDStyleMultiMark

            mMultiMark.Name = GetElementAttributeValue(root, "name")
            Dim element As Xml.XmlNode
            element = root.SelectSingleNode("font_color")
            mMultiMark.FontColor = LoadElementCOLOR(element)
            'With mark
            Dim element_list As Xml.XmlNodeList = root.SelectNodes("with_mark")
            Dim n As Integer = element_list.Count
            If n > 0 Then
                n -= 1
                For i As Integer = 0 To n
                    Dim with_mark As clsUnEDStyleWithMark = LoadElementWITH_MARK(element_list.Item(i))
                    If with_mark IsNot Nothing Then mMultiMark.WithMark.Add(with_mark)
                Next
            End If
            Return mMultiMark
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementMULTIMARK", ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds a line style from its name, font_color, pen and with_mark children. The pen becomes
    ''' the stroke in DrawUnEdStyleLineOnDC, and each with_mark places marks along the drawn path.
    ''' </summary>
    Private Function LoadElementLINE(root As Xml.XmlNode) As clsUnEdStyleLine
        Dim mLine As clsUnEdStyleLine = Nothing
        Try
            If (root Is Nothing) Then Exit Function
            mLine = New clsUnEDStyleLine

            mLine.Name = GetElementAttributeValue(root, "name")
            Dim element As Xml.XmlNode
            element = root.SelectSingleNode("font_color")
            mLine.FontColor = LoadElementCOLOR(element)
            element = root.SelectSingleNode("pen")
            ' A missing pen element still gives a default clsPen, so mLine.Pen is set whenever
            ' this line is reached.
            mLine.Pen = LoadElementPEN(element)
            'with marks
            Dim element_list As Xml.XmlNodeList = root.SelectNodes("with_mark")
            Dim n As Integer = element_list.Count
            If n > 0 Then
                n -= 1
                For i As Integer = 0 To n
                    Dim with_mark As clsUnEDStyleWithMark = LoadElementWITH_MARK(element_list.Item(i))
                    If with_mark IsNot Nothing Then mLine.WithMark.Add(with_mark)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementLINE", ex)
        End Try
        Return mLine
    End Function
    ''' <summary>
    ''' Builds a multi-line style: with_line entries name line styles drawn at an axis offset, and
    ''' with_mark entries place marks along the centre path. A multi-line has no pen of its own.
    ''' </summary>
    Private Function LoadElementMULTILINE(root As Xml.XmlNode) As clsUnEdStyleMultiline
        Dim mMultiLine As clsUnEdStyleMultiline = Nothing
        Try
            If (root Is Nothing) Then Exit Function
            mMultiLine = New clsUnEDStyleMultiLine

            mMultiLine.Name = GetElementAttributeValue(root, "name")
            Dim element As Xml.XmlNode
            element = root.SelectSingleNode("font_color")
            mMultiLine.FontColor = LoadElementCOLOR(element)
            'with marks
            Dim element_list As Xml.XmlNodeList = root.SelectNodes("with_mark")
            Dim n As Integer = element_list.Count
            If n > 0 Then
                n -= 1
                For i As Integer = 0 To n
                    Dim with_mark As clsUnEDStyleWithMark = LoadElementWITH_MARK(element_list.Item(i))
                    If with_mark IsNot Nothing Then mMultiLine.WithMark.Add(with_mark)
                Next
            End If
            'with lines
            element_list = root.SelectNodes("with_line")
            n = element_list.Count
            If n > 0 Then
                n -= 1
                For i As Integer = 0 To n
                    Dim with_line As clsUnEDStyleWithLine = LoadElementWITH_LINE(element_list.Item(i))
                    If with_line IsNot Nothing Then mMultiLine.WithLine.Add(with_line)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementMULTILINE", ex)
        End Try
        Return mMultiLine
    End Function
    ''' <summary>
    ''' Reads a circle primitive. Radius comes from an attribute, and pen, brush and origin come
    ''' from child elements matched case-insensitively. If the same child appears twice, the last
    ''' one wins. On an exception the function logs it and returns Nothing, so the caller skips the
    ''' circle.
    ''' </summary>
    Private Function LoadElementCIRCLE(root As Xml.XmlNode) As clsUnEdStyleCircle
        Dim mCircle As clsUnEdStyleCircle = Nothing
        If (root Is Nothing) Then Exit Function
        Try
            Dim mCircle1 As New clsUnEDStyleCircle()
            Dim xml_s As String = GetElementAttributeValue(root, "radius")
            ' A missing or non-numeric radius leaves the constructor's default. CInt rounds a
            ' fractional value, so "3.7" gives 4.
            If IsNumeric(xml_s) Then
                mCircle1.Radius = CInt(xml_s)
            End If
            Dim uname As String
            For i As Integer = 0 To root.ChildNodes.Count - 1
                uname = UCase(root.ChildNodes.Item(i).Name)
                Select Case (uname)
                        Case "PEN"
                            mCircle1.Pen = LoadElementPEN(root.ChildNodes.Item(i))
                        Case "BRUSH"
                            mCircle1.Brush = LoadElementBRUSH(root.ChildNodes.Item(i))
                        Case "ORIGIN"
                            mCircle1.Origin = LoadElementPOINT(root.ChildNodes.Item(i))
                        End Select
            Next
            ' The result is assigned only after every child has been read. This is why a failure
            ' partway through yields Nothing instead of a half-built circle.
            mCircle = mCircle1
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementCIRCLE", ex)
            mCircle=Nothing
        End Try
        Return mCircle
    End Function
    ''' <summary>
    ''' Reads a polyline primitive from its pen and point_array children, matched
    ''' case-insensitively. Any exception returns Nothing, so the mark omits it.
    ''' </summary>
    Private Function LoadElementPOLYLINE(root As Xml.XmlNode) As clsUnEdStylePolyline
        Dim mPolyline As clsUnEdStylePolyline = Nothing
        If (root Is Nothing) Then Exit Function
        Try
            Dim mPolyline1 As New clsUnEDStylePolyline()
            Dim uname As String = ""
            For i As Integer = 0 To root.ChildNodes.Count - 1
                    uname = UCase(root.ChildNodes.Item(i).Name)
                    Select Case uname
                        Case "PEN"
                            mPolyline1.Pen = LoadElementPEN(root.ChildNodes.Item(i))
                        Case "POINT_ARRAY"
                            mPolyline1.PointArray = LoadElementPOINT_ARRAY(root.ChildNodes.Item(i))
                    End Select
                Next
            mPolyline = mPolyline1
         Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementPOLYLINE", ex)
            mPolyline=Nothing
        End Try
        Return mPolyline
    End Function
    ''' <summary>
    ''' Reads a filled shape primitive from its pen, brush and point_array children. It follows the
    ''' same all-or-nothing rule as the circle and polyline loaders.
    ''' </summary>
    Private Function LoadElementSHAPE(root As Xml.XmlNode) As clsUnEdStyleShape
        Dim mShape As clsUnEdStyleShape = Nothing
        If (root Is Nothing) Then Exit Function
        Try
            Dim mShape1 As New clsUnEdStyleShape
            Dim uname As String = ""
            For i As Integer = 0 To root.ChildNodes.Count - 1
                uname = UCase(root.ChildNodes.Item(i).Name)
                Select Case uname
                    Case "PEN"
                        mShape1.Pen = LoadElementPEN(root.ChildNodes.Item(i))
                    Case "BRUSH"
                        mShape1.Brush = LoadElementBRUSH(root.ChildNodes.Item(i))
                    Case "POINT_ARRAY"
                        mShape1.PointArray = LoadElementPOINT_ARRAY(root.ChildNodes.Item(i))
                End Select
            Next
            mShape = mShape1
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementSHAPE", ex)
            mShape=Nothing
        End Try
        Return mShape
    End Function
    ''' <summary>
    ''' Reads the placement of a named mark: center becomes the mark_shift passed when drawing,
    ''' interval is the spacing for repeated placement along a path, and scale is the mark size used
    ''' when the caller passes 0. Attributes that are missing or not numeric keep the constructor
    ''' defaults.
    ''' </summary>
    Private Function LoadElementWITH_MARK(root As Xml.XmlNode) As clsUnEDStyleWithMark
        Dim mWithMark As clsUnEDStyleWithMark = Nothing
        Try
            If (root Is Nothing) Then Exit Function
            mWithMark = New clsUnEDStyleWithMark
            mWithMark.Name = GetElementAttributeValue(root, "name")
            Dim s As String = GetElementAttributeValue(root, "center")
            If IsNumeric(s) Then
                mWithMark.Center = CInt(s)
            End If
            s = GetElementAttributeValue(root, "interval")
            If IsNumeric(s) Then
                mWithMark.Interval = CInt(s)
            End If
            s = GetElementAttributeValue(root, "scale")
            ' The explicit length test adds nothing to IsNumeric, because IsNumeric already
            ' rejects the empty string. CSng keeps fractions, so "0.5" halves the mark.
            If s.length > 0 AndAlso IsNumeric(s) Then
                mWithMark.Scale = CSng(s)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementWITH_MARK", ex)
        End Try
        Return mWithMark
    End Function
    ''' <summary>
    ''' Reads a line reference for a multi-line: the line style's name and axis_separation, which
    ''' DrawUnEdStyleMultiLineOnDC multiplies by the canvas rate to get the offset distance.
    ''' </summary>
    Private Function LoadElementWITH_LINE(root As Xml.XmlNode) As clsUnEDStyleWithLine
        Dim mWithLine As clsUnEDStyleWithLine = Nothing
        Try
            If (root Is Nothing) Then Exit Function
            mWithLine = New clsUnEDStyleWithLine
            mWithLine.Name = GetElementAttributeValue(root, "name")
            Dim s As String = GetElementAttributeValue(root, "axis_separation")
            If IsNumeric(s) Then
                mWithLine.AxisSeparation = CInt(s)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementWITH_LINE", ex)
        End Try
        Return mWithLine
    End Function
    ''' <summary>
    ''' Reads a colour from the a, r, g and b attributes. A missing element or attribute leaves the
    ''' default component values of a new clsColor, so callers always receive an object, never
    ''' Nothing.
    ''' </summary>
    Private Function LoadElementCOLOR(root As Xml.XmlNode) As clsColor
        Dim mColor As IColor = New clsColor
        Try
            If (root Is Nothing) Then Return mColor
            Dim s As String = GetElementAttributeValue(root, "a")
            If IsNumeric(s) Then mColor.Alpha = CInt(s)
            s = GetElementAttributeValue(root, "r")
            If IsNumeric(s) Then mColor.Red = CInt(s)
            s = GetElementAttributeValue(root, "g")
            If IsNumeric(s) Then mColor.Green = CInt(s)
            s = GetElementAttributeValue(root, "b")
            If IsNumeric(s) Then mColor.Blue = CInt(s)
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementCOLOR", ex)
        End Try
        Return mColor
    End Function
    ''' <summary>
    ''' Reads a brush's numeric type and hatch_style plus its fore_color and back_color children.
    ''' When root is Nothing, it returns a default clsBrush.
    ''' </summary>
    Friend Function LoadElementBRUSH(root As Xml.XmlNode) As clsBrush
        Dim mBrush As IBrush = New clsBrush
        Try
            If (root Is Nothing) Then Return mBrush
            Dim s As String = GetElementAttributeValue(root, "type")

            If IsNumeric(s) Then mBrush.Type = CInt(s)

            s = GetElementAttributeValue(root, "hatch_style")
            If IsNumeric(s) Then mBrush.HatchStyle = CInt(s)

            Dim node As Xml.XmlNode
            node = root.SelectSingleNode("fore_color")
            mBrush.ForeColor = LoadElementCOLOR(node)
            node = root.SelectSingleNode("back_color")
            mBrush.BackColor = LoadElementCOLOR(node)
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementBRUSH", ex)
        End Try
        Return mBrush
    End Function
    ''' <summary>
    ''' Reads a pen's numeric dash_style, width, line_join, line_cap and colour. An optional
    ''' dash_array of points becomes a custom dash pattern.
    ''' </summary>
    Friend Function LoadElementPEN(root As Xml.XmlNode) As clsPen
        Dim mPen As IPen = New clsPen
        Try
            If (root Is Nothing) Then Return mPen
            Dim s As String = ""
            s = GetElementAttributeValue(root, "dash_style")
            If IsNumeric(s) Then mPen.DashStyle = CInt(s)

            s = GetElementAttributeValue(root, "width")
            ' Width uses CSng, so fractional widths such as "0.5" are kept, while the other pen
            ' attributes are rounded to integers.
            If IsNumeric(s) Then mPen.Width = CSng(s)

            s = GetElementAttributeValue(root, "line_join")
            If IsNumeric(s) Then mPen.LineJoin = CInt(s)

            s = GetElementAttributeValue(root, "line_cap")
            If IsNumeric(s) Then mPen.LineCap = CInt(s)

            'color
            Dim node As Xml.XmlNode
            node = root.SelectSingleNode("color")
            mPen.Color = LoadElementCOLOR(node)

            node = root.SelectSingleNode("dash_array")
            ' LoadElementPOINT_ARRAY returns an empty array for a missing node, so without
            ' dash_array the numeric dash_style read above stays in force.
            Dim arr As Point() = LoadElementPOINT_ARRAY(node)
            If arr.Length > 0 Then
                Dim m As Integer = arr.Length - 1
                ' A dash_array always overrides dash_style with Custom, whatever the attribute
                ' said.
                mPen.DashStyle = Drawing2D.DashStyle.Custom

                ' Each point supplies two pattern values, X then Y. For example, points (3,1) and
                ' (2,1) give an array of length 4 holding {3,1,2,1}, which SaveElementPEN splits
                ' back into the same points.
                Dim arrFloat As Single() = New Single(2 * (m + 1) - 1) {}
                Dim index As Integer = 0
                for i As Integer = 0 To m
                    arrFloat(index) = arr(i).X
                    arrFloat(index + 1) = arr(i).Y
                    index = index + 2
                Next

                mPen.DashPattern = arrFloat.ToList
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementPEN", ex)
        End Try
        Return mPen
    End Function
    ''' <summary>
    ''' Reads x and y attributes into a Point. A missing node or attribute leaves that coordinate at
    ''' 0, and fractional text is rounded by CInt.
    ''' </summary>
    Private Function LoadElementPOINT(root As Xml.XmlNode) As Point
        Dim mPoint As Point = New Point
        Try
            If (root Is Nothing) Then Return mPoint
            Dim s As String = GetElementAttributeValue(root, "x")
            If IsNumeric(s) Then
                mPoint.X = CInt(s)
            End If
            s = GetElementAttributeValue(root, "y")
            If IsNumeric(s) Then
                mPoint.Y = CInt(s)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementPOINT", ex)
        End Try
        Return mPoint
    End Function
    ''' <summary>
    ''' Reads all direct "point" children in document order. The empty array is assigned first, so a
    ''' missing node or no points yields a zero-length array rather than Nothing, and callers rely
    ''' on this by checking Length.
    ''' </summary>
    Private Function LoadElementPOINT_ARRAY(root As Xml.XmlNode) As Point()
        Dim tmpPointArr As Point() = Nothing
        Try
            tmpPointArr=New Point() {}
            If (root Is Nothing) Then Return tmpPointArr
            Dim point_list As Xml.XmlNodeList = root.SelectNodes("point")
            Dim n As Integer = point_list.Count
            If n > 0 Then
                n -= 1
                ReDim tmpPointArr(n)
                for i As Integer = 0 To n
                    tmpPointArr(i) = LoadElementPOINT(point_list.Item(i))
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:LoadElementPOINT_ARRAY", ex)
        End Try
        Return tmpPointArr
    End Function
    ''' <summary>
    ''' Returns an attribute's text, or String.Empty when the node is Nothing, has no attributes, or
    ''' lacks the named one. The loaders' IsNumeric checks treat String.Empty as "not set".
    ''' </summary>
    Private Function GetElementAttributeValue(root As Xml.XmlNode, strAttributeName As String) As String
        Dim xml_attribute As Xml.XmlAttribute
        Try
            If root IsNot Nothing Then
                ' Attributes is Nothing for non-element nodes such as comments. Reading Count on
                ' it then throws, which is logged here, and String.Empty is returned.
                If root.Attributes.count > 0 Then
                    xml_attribute = root.Attributes(strAttributeName)
                    If xml_attribute IsNot Nothing Then
                        Return  xml_attribute.Value
                    End if
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:GetElementAttributeValue", ex)
        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Creates, but does not attach, an element holding the colour's a, r, g and b as attributes,
    ''' the names LoadElementCOLOR reads. The element is created outside the Try, so a failure in
    ''' CreateElement reaches the caller.
    ''' </summary>
    Private Function SaveElementCOLOR(ByVal xmlDoc As Xml.XmlDocument, ByVal element_name As String, ByVal tmpRGB As IColor) As Xml.XmlElement
        'create COLOR XML structure
        Dim colorElement As Xml.XmlElement = xmlDoc.CreateElement(element_name)
        Try
            colorElement.SetAttribute("a", tmpRGB.Alpha.ToString)
            colorElement.SetAttribute("r", tmpRGB.Red.ToString)
            colorElement.SetAttribute("g", tmpRGB.Green.ToString)
            colorElement.SetAttribute("b", tmpRGB.Blue.ToString)
        Catch ex As Exception
            GlobalWriteError("unEdStyle:SaveElementCOLOR", ex)
        End Try
        Return colorElement
    End Function
    ''' <summary>
    ''' Builds a brush element with type, hatch_style, fore_color and back_color in the layout
    ''' LoadElementBRUSH expects. LoadElementBRUSH reads type and hatch_style back only when their
    ''' text is numeric.
    ''' </summary>
    Friend Function SaveElementBRUSH(xmlDoc As Xml.XmlDocument, tmpBRUSH As IBrush) As Xml.XmlElement
        Dim brushElement As Xml.XmlElement = xmlDoc.CreateElement("brush") 'create BRUSH XML structure
        Try
            brushElement.SetAttribute("type", CStr(tmpBRUSH.Type))
            brushElement.SetAttribute("hatch_style", CStr(tmpBRUSH.HatchStyle))
            Dim xmlelemRGB As Xml.XmlElement
            xmlelemRGB = SaveElementCOLOR(xmlDoc, "fore_color", tmpBRUSH.ForeColor)
            brushElement.AppendChild(xmlelemRGB)
            xmlelemRGB = SaveElementCOLOR(xmlDoc, "back_color", tmpBRUSH.BackColor)
            brushElement.AppendChild(xmlelemRGB)
        Catch ex As Exception
            GlobalWriteError("unEdStyle:SaveElementBRUSH", ex)
        End Try
        Return brushElement
    End Function
    ''' <summary>
    ''' Builds a pen element in the layout LoadElementPEN expects. A custom dash pattern with more
    ''' than one value is also written as a dash_array of points, two pattern values per point.
    ''' </summary>
    Friend Function SaveElementPEN(ByVal xmlDoc As Xml.XmlDocument, ByVal tmpPEN As IPen) As Xml.XmlElement
        'create PEN XML structure
        Dim penElement As Xml.XmlElement = xmlDoc.CreateElement("pen")
        Try
            penElement.SetAttribute("dash_style", CStr(tmpPEN.DashStyle))
            penElement.SetAttribute("width", tmpPEN.Width.ToString)
            penElement.SetAttribute("line_join", CStr(tmpPEN.LineJoin))
            penElement.SetAttribute("line_cap", CStr(tmpPEN.LineCap))
            Dim xmlelemCOLOR As Xml.XmlElement
            xmlelemCOLOR = SaveElementCOLOR(xmlDoc, "color", tmpPEN.Color)
            penElement.AppendChild(xmlelemCOLOR)
            if(tmpPEN.DashStyle=Drawing2D.DashStyle.Custom) AndAlso (tmpPEN.DashPattern.Count > 1) Then
                ' Example: a pattern of 4 values gives last_index 1, so two points.
                Dim last_index As Integer = CInt(tmpPEN.DashPattern.Count / 2 - 1)
                ' New Point(last_index) {} has last_index + 1 elements, one for each pair of
                ' pattern values.
                Dim tmpPointArr As Point() = New Point(last_index) {}
                Dim index As Integer = 0
                for i As Integer = 0 To last_index
                    tmpPointArr(i).X = CInt(tmpPEN.DashPattern(index))
                    tmpPointArr(i).Y = CInt(tmpPEN.DashPattern(index + 1))
                    index = index + 2
                Next
                ' The variable first held the colour element and is reused here for the dash_array
                ' element, which is appended after the colour.
                xmlelemCOLOR = SaveElementPOINT_ARRAY(xmlDoc, "dash_array", tmpPointArr)
                penElement.AppendChild(xmlelemCOLOR)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:SaveElementPEN", ex)
        End Try
        Return penElement
    End Function
    ''' <summary>
    ''' The element is named "point", the exact name LoadElementPOINT_ARRAY selects.
    ''' </summary>
    Private Function SaveElementPOINT(xmlDoc As Xml.XmlDocument,tmpPoint As Point) As Xml.XmlElement
        Dim pointElement As Xml.XmlElement = xmlDoc.CreateElement("point")
        Try
            pointElement.SetAttribute("x", tmpPoint.X.ToString)
            pointElement.SetAttribute("y", tmpPoint.Y.ToString)
        Catch ex As Exception
            GlobalWriteError("unEdStyle:SaveElementPOINT", ex)
        End Try
        Return pointElement
    End Function
    ''' <summary>
    ''' Writes the points in array order under element_name. An empty array gives an element with no
    ''' children, which reads back as an empty array.
    ''' </summary>
    Private Function SaveElementPOINT_ARRAY(xmlDoc As Xml.XmlDocument,element_name As String,tmp_point_array As Point()) As Xml.XmlElement
        Dim pointArrayElement As Xml.XmlElement = xmlDoc.CreateElement(element_name)
        Try
            Dim tmpPoint As Xml.XmlElement
            for i As Integer = 0 To tmp_point_array.Length - 1
                tmpPoint = SaveElementPOINT(xmlDoc, tmp_point_array(i))
                pointArrayElement.AppendChild(tmpPoint)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdStyle:SaveElementPOINT_ARRAY", ex)
        End Try
        Return pointArrayElement
    End Function
#End Region

#Region "DRAW: mark, multimark, line, multiline "

    ''' <summary>
    ''' Draws the named mark centred on (X, y). A name not in StyleMarks, or a mark without a
    ''' Definition, draws nothing. Primitives are scaled by the computed size, shifted along x by
    ''' mark_shift, and rotated by angle in radians.
    ''' </summary>
    Friend Sub DrawUnEdStyleMarkOnDC(hDc As Graphics, mark_name As String, X As Int32, y As Int32, size As Single, canvasScaleRate As Double, canvasCurrentScale As Single, NoPixelsInMM As Double, optional angle As Double = 0.0, optional mark_shift As Integer = 0,Optional ByRef thema_style As IGraphicObjectStyle = Nothing,Optional is_thema As Boolean=false)
        If StyleMarks.ContainsKey(mark_name) Then
            If StyleMarks(mark_name).Definition IsNot Nothing Then
                Dim i,j As Integer
                ' Non-scalable marks are sized only by screen resolution. For example,
                ' NoPixelsInMM = 4 gives a scale_rate of 0.4.
                Dim scale_rate As Double = NoPixelsInMM / 10
                If StyleMarks(mark_name).IsScalable Then
                    ' For scalable marks, passing a thema_style alone is enough to use it. For
                    ' non-scalable marks, the caller must also pass is_thema = True.
                    If(thema_style IsNot Nothing) AndAlso (Not is_thema) Then is_thema=True
                    ' Scalable marks follow the canvas zoom instead. For example, canvasScaleRate
                    ' 2 and canvasCurrentScale 50 give 2 × 0.5 = 1.0.
                    scale_rate=canvasScaleRate*(canvasCurrentScale/100)
                End If
                ' A size of 0 means "use the rate as it is". Otherwise size multiplies it, so size
                ' 2 with rate 0.4 draws at 0.8.
                If size = 0 Then
                    size = scale_rate
                Else
                    size = size * scale_rate
                End If
                Dim tmpstyle_definition As clsUnEDStyleDefinition = StyleMarks(mark_name).Definition
                ' j counts all primitives across the three lists and bounds the positions examined
                ' by the loop below.
                If tmpstyle_definition.CircleList IsNot Nothing Then j = tmpstyle_definition.CircleList.Count
                If tmpstyle_definition.ShapeList IsNot Nothing Then j = j + tmpstyle_definition.ShapeList.Count
                If tmpstyle_definition.PolylineList IsNot Nothing Then j = j + tmpstyle_definition.PolylineList.Count
                if j > 0 Then
                    ' For each k, the loop draws at most one circle, then one shape, then one
                    ' polyline whose Position equals k. With two circles and one shape, j is 3:
                    ' k=0 draws circle 0 and shape 0, k=1 draws circle 1, and k=2 draws nothing.
                    for k As Integer = 0 To j - 1 'draw marks in the order of their position
                        If tmpstyle_definition.CircleList IsNot Nothing AndAlso tmpstyle_definition.CircleList.Count > 0 Then
                            For i = 0 To tmpstyle_definition.CircleList.Count - 1
                                If tmpstyle_definition.CircleList(i).Position = k Then
                                    If is_thema Then
                                        DrawUnEdStyleMarkOnDC_CIRCLE(tmpstyle_definition.CircleList(i), hDc, X, y, size, canvasScaleRate,mark_shift, thema_style)
                                    Else
                                        DrawUnEdStyleMarkOnDC_CIRCLE(tmpstyle_definition.CircleList(i), hDc, X, y, size, canvasScaleRate,mark_shift)
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                        If tmpstyle_definition.ShapeList IsNot Nothing AndAlso tmpstyle_definition.ShapeList.Count > 0 Then
                            For i = 0 To tmpstyle_definition.ShapeList.Count - 1
                                If tmpstyle_definition.ShapeList(i).Position = k Then
                            If is_thema Then
                                DrawUnEdStyleMarkOnDC_SHAPE(tmpstyle_definition.ShapeList(i), hDc, X, y, size, canvasScaleRate,angle,mark_shift, thema_style)
                            Else
                                DrawUnEdStyleMarkOnDC_SHAPE(tmpstyle_definition.ShapeList(i), hDc, X, y, size, canvasScaleRate,angle,mark_shift)
                            End If
                                    Exit For
                                End If
                            Next
                        End If
                        If tmpstyle_definition.PolylineList IsNot Nothing AndAlso tmpstyle_definition.PolylineList.Count > 0 Then
                            For i = 0 To tmpstyle_definition.PolylineList.Count - 1
                                If tmpstyle_definition.PolylineList(i).Position = k Then
                            If is_thema Then
                                DrawUnEdStyleMarkOnDC_POLYLINE(tmpstyle_definition.PolylineList(i), hDc, X, y, size, canvasScaleRate,angle,mark_shift, thema_style)
                            Else
                                DrawUnEdStyleMarkOnDC_POLYLINE(tmpstyle_definition.PolylineList(i), hDc, X, y, size, canvasScaleRate,angle,mark_shift)
                            End If
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Places marks at the two ends of a point list: WithMark(0) at the first point and
    ''' WithMark(1), when present, at the last point. Each is shifted by its Center value. No angle
    ''' is passed, so neither mark is rotated. Fewer than two points, or an unknown name, draws
    ''' nothing.
    ''' </summary>
    Friend Sub DrawUnEdStyleMultiMarkOnDC(hDc As Graphics, multi_mark_name As String, arrPoints As Point(), canvasScaleRate As Double, canvasCurrentScale As Single, NoPixelsInMM As Double, style As IGraphicObjectStyle,Optional mark_size As Single = 0,Optional ByRef thema_style As IGraphicObjectStyle=Nothing)
        if StyleMultiMarks.ContainsKey(multi_mark_name) AndAlso  arrPoints.Length >= 2 then
            Dim sMultiMark As clsUnEDStyleMultiMark = StyleMultiMarks(multi_mark_name)
            If sMultiMark.WithMark.Count > 0 Then
                Dim n As Integer = arrPoints.Length - 1
                DrawUnEdStyleMarkOnDC(hDc, sMultiMark.WithMark(0).Name, arrPoints(0).X, arrPoints(0).Y, mark_size, canvasScaleRate, canvasCurrentScale, NoPixelsInMM, mark_shift:=sMultiMark.WithMark(0).Center,thema_style:=thema_style,is_thema:=(thema_style IsNot Nothing))
                If sMultiMark.WithMark.Count > 1 Then DrawUnEdStyleMarkOnDC(hDc, sMultiMark.WithMark(1).Name, arrPoints(n).X, arrPoints(n).Y, mark_size, canvasScaleRate, canvasCurrentScale, NoPixelsInMM, mark_shift:=sMultiMark.WithMark(1).Center,thema_style:=thema_style,is_thema:=(thema_style IsNot Nothing))
            End If
            sMultimark=Nothing
        End If
    End Sub

    ''' <summary>
    ''' Draws one circle of a mark. Its centre is the mark point plus size × (origin + mark_shift on
    ''' x), and its radius is size × Radius. The fill is drawn before the outline so the outline
    ''' stays visible.
    ''' </summary>
    Private Sub DrawUnEdStyleMarkOnDC_CIRCLE(sCIRCLE As clsUnEDStyleCircle, hDc As Graphics, X As Int32, y As Int32, size As Single, canvasScaleRate As Double,Optional mark_shift As Integer = 0,Optional ByRef thema_style As IGraphicObjectStyle = Nothing)
        Dim tmpPen As Pen
        Dim tmpBrush As Brush
        Dim rect As RectangleF
        With sCIRCLE
            ' The theme's pen replaces the circle's own pen only when the theme is a region style
            ' that carries a pen.
            If(thema_style IsNot Nothing) AndAlso (TypeOf thema_style Is IGraphicObjectRegionStyle) AndAlso (CType(thema_style,IGraphicObjectRegionStyle).Pen IsNot Nothing) then
                tmpPen=CType(thema_style,IGraphicObjectRegionStyle).Pen.GetPen
            Else
                tmpPen = .Pen.GetPen
            End If
            ' An opaque white back colour keeps the circle's own brush even under a theme. Any
            ' other colour lets a region theme with a real brush, one whose Type is not NoBrush,
            ' supply the fill.
            if(.Brush.BackColor.Red=255) andalso (.Brush.BackColor.Green=255) AndAlso (.Brush.BackColor.Blue=255) AndAlso (.Brush.BackColor.Alpha=255) then
                tmpBrush=.Brush.GetBrush
            ElseIf(thema_style IsNot Nothing) AndAlso (TypeOf thema_style Is IGraphicObjectRegionStyle) AndAlso (CType(thema_style,IGraphicObjectRegionStyle).Brush IsNot Nothing) AndAlso CType(thema_style,IGraphicObjectRegionStyle).Brush.Type<>enumBrushType.NoBrush then
                tmpBrush=CType(thema_style,IGraphicObjectRegionStyle).Brush.GetBrush
            Else
                tmpBrush = .Brush.GetBrush
            End If
            ' Example: with X = 100, y = 50, size 0.5, origin (10, 0), mark_shift 0 and Radius 4,
            ' the rectangle runs from (103, 48) to (107, 52).
            rect = RectangleF.FromLTRB(X + size * (.Origin.X + mark_shift - .Radius), y + size * (.Origin.Y - .Radius), X + size * (.Origin.X + mark_shift + .Radius), y + size * (.Origin.Y + .Radius))
        End With

        ' GetBrush may give Nothing, and then only the outline is drawn.
        If tmpBrush IsNot Nothing Then hDc.FillEllipse(tmpBrush, rect)
        hDc.DrawEllipse(tmpPen, rect)
    End Sub
    ''' <summary>
    ''' Draws one filled polygon of a mark. It uses the same theme rules as the circle, and its
    ''' points are transformed by RecalculateMarkArrayOfPoints, so the shape rotates with angle.
    ''' </summary>
    Private Sub DrawUnEdStyleMarkOnDC_SHAPE(sSHAPE As clsUnEDStyleShape, hDc As Graphics, X As Int32, y As Int32, size As Single, canvasScaleRate As Double,Optional angle As Double = 0.0,Optional mark_shift As Integer = 0,Optional ByRef thema_style As IGraphicObjectStyle = Nothing)
        With sSHAPE
            Dim tmpPen As Pen
            If(thema_style IsNot Nothing) AndAlso (TypeOf thema_style Is IGraphicObjectRegionStyle) AndAlso (CType(thema_style,IGraphicObjectRegionStyle).Pen IsNot Nothing) then
                tmpPen=CType(thema_style,IGraphicObjectRegionStyle).Pen.GetPen
            Else
                tmpPen = .Pen.GetPen
            End If
            Dim tmpBrush As Brush
            if(.Brush.BackColor.Red=255) andalso (.Brush.BackColor.Green=255) AndAlso (.Brush.BackColor.Blue=255) AndAlso (.Brush.BackColor.Alpha=255) then
                tmpBrush=.Brush.GetBrush
            ElseIf(thema_style IsNot Nothing) AndAlso (TypeOf thema_style Is IGraphicObjectRegionStyle) AndAlso (CType(thema_style,IGraphicObjectRegionStyle).Brush IsNot Nothing) AndAlso CType(thema_style,IGraphicObjectRegionStyle).Brush.Type<>enumBrushType.NoBrush then
                tmpBrush=CType(thema_style,IGraphicObjectRegionStyle).Brush.GetBrush
            Else
                tmpBrush = .Brush.GetBrush
            End If
            ' A shape with no points draws nothing. This also avoids passing an empty array to the
            ' polygon calls.
            If .PointArray.Length > 0 Then
                Dim tmp_arr_point As Point() = RecalculateMarkArrayOfPoints(.PointArray, X, y, size, canvasScaleRate, angle,mark_shift)
                If Not IsNothing(tmpBrush)                  Then hDc.FillPolygon(tmpBrush, tmp_arr_point)
                hDc.DrawPolygon(tmpPen, tmp_arr_point)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Draws one open polyline of a mark with the theme's pen when the theme has one, otherwise
    ''' with its own pen. Unlike circles and shapes, the theme is cast directly to an edge style
    ''' here.
    ''' </summary>
    Private Sub DrawUnEdStyleMarkOnDC_POLYLINE(sPOLYLINE As clsUnEDStylePolyline, hDc As Graphics, X As Int32, y As Int32, size As Single, canvasScaleRate As Double,Optional angle As Double = 0.0,Optional mark_shift As Integer = 0,Optional ByRef thema_style As IGraphicObjectStyle = Nothing)
        with sPOLYLINE
            Dim p As Pen
            if(thema_style IsNot Nothing) AndAlso (CType(thema_style,IGraphicObjectEdgeStyle).Pen IsNot Nothing) Then
                p=CType(thema_style,IGraphicObjectEdgeStyle).Pen.GetPen
            Else
                p=.Pen.GetPen
            End If
            if .PointArray.Length > 0 then
                Dim tmp_arr_points As Point() = RecalculateMarkArrayOfPoints(.PointArray, X, y, size, canvasScaleRate, angle,mark_shift)
                hDc.DrawLines(p, tmp_arr_points)
            End if
        end with
    End Sub

    ''' <summary>
    ''' Turns mark-local points into canvas points. Each point is shifted by mark_shift on x,
    ''' multiplied by size, rotated about the mark point when angle is positive, and then offset by
    ''' (X, y). Assigning the Double results to Point fields rounds them.
    ''' </summary>
    Private Function RecalculateMarkArrayOfPoints(point_array As Point(), X As Integer, y As Integer, size As Single, canvasScaleRate As Double, Optional angle As Double = 0.0, Optional mark_shift as Integer = 0) As Point()
        Dim arr_points As Point() = nothing
        If point_array.Length > 0 Then
            Dim i, ni As Integer
            ni = point_array.Length - 1
            ReDim arr_points(ni)
            for i=0 To ni
                ' Example: with size 0.5, point (10, -4) and mark_shift 2, the scaled point is (6,
                ' -2). Without rotation and with X = 100, y = 50, it ends at (106, 48).
                arr_points(i).X = size * (point_array(i).X+ mark_shift)
                arr_points(i).Y = size * point_array(i).Y
            Next
            ' Only positive angles rotate, so 0 and negative values take the plain translation
            ' branch.
            If angle > 0.0 Then
                Dim arr_points_rotate(ni) As Point
                ' Both names now refer to the same array. Each element's X and Y are read into x1
                ' and y1 before that element is overwritten, so the values of other points are not
                ' disturbed.
                arr_points_rotate = arr_points
                Dim x1 As Double
                Dim y1 As Double
                for i=0 To ni
                    ' Standard rotation. For example, (6, -2) at angle π/2 gives x1 = 2 and y1 =
                    ' 6, so with X = 100 and y = 50 the point lands at (102, 56).
                    x1 = Math.Cos(angle) * arr_points_rotate(i).X - Math.Sin(angle) * arr_points_rotate(i).Y
                    y1 = Math.Sin(angle) * arr_points_rotate(i).X + Math.Cos(angle) * arr_points_rotate(i).Y
                    arr_points(i).X = X + x1
                    arr_points(i).Y = y + y1
                Next
            Else
                for i=0 To ni
                    arr_points(i).X = X + arr_points(i).X
                    arr_points(i).Y = y + arr_points(i).Y
                Next
            End If
            Else
                arr_points=new Point(){}
            End If
        Return arr_points
    End Function

    ''' <summary>
    ''' Strokes arrPoints with the named line style's pen, using the shape chosen by
    ''' graphic_object_type, and then places each of the style's with_mark entries along arrPoints.
    ''' An unknown name or fewer than two points draws nothing.
    ''' </summary>
    Friend Sub DrawUnEdStyleLineOnDC(hDc As Graphics, line_name As String, arrPoints As Point(), canvasScaleRate As Double, canvasCurrentScale As Single, NoPixelsInMM As Double, style As IGraphicObjectEdgeStyle, graphic_object_type As enumGraphicObjectType,Optional mark_size As Single = 0,Optional ByRef thema_style As IGraphicObjectEdgeStyle = Nothing)
        If StyleLines.ContainsKey(line_name) AndAlso  arrPoints.Length >= 2 then
            Dim mLine As clsUnEDStyleLine = StyleLines(line_name)
            Dim tmpPen As IPen = New clsPen
            ' Scaling and recolouring happen on the separate clsPen built here. The original dash
            ' values are read from mLine.Pen below.
            tmpPen.copy(mLine.Pen)
            Dim i,ni As Integer
            If tmpPen.DashStyle=Drawing2D.DashStyle.Custom Then
                ' Custom dash lengths follow the canvas zoom and are rounded, with a minimum of 1.
                ' For example, rate 0.2 turns 3 into CInt(0.6) = 1, and turns 2 into CInt(0.4) =
                ' 0, which is then raised to 1.
                Dim rate As Double = canvasScaleRate*(canvasCurrentScale/100.0)
                Dim d As Integer
                ni=mline.Pen.DashPattern.Count-1
                Dim pattern As List(Of Single) = tmpPen.DashPattern
                for i=0 To ni
                    d=CInt(rate*mline.Pen.DashPattern(i))
                    If d < 1.0 Then d=1
                    pattern(i)=d
                Next
                tmpPen.DashPattern = pattern
            End If
            ' A theme pen supplies the colour and, when positive, the width. Without one, a style
            ' pen width of zero or less supplies the style colour and the negated width, so −2
            ' becomes width 2, and 0 leaves the width unchanged.
            If(thema_style IsNot Nothing) AndAlso (thema_style.Pen IsNot Nothing) Then
                CopyColorToObject(thema_style.Pen.color,Tmppen,thema_style.Pen.Width)
            ElseIf(style.pen.Width <= 0.0) Then
                CopyColorToObject(style.Pen.color,Tmppen,-1*style.Pen.Width)
            End If
            Dim pStroke As Pen = tmpPen.GetPen
            ' Object types not handled by any branch get no stroke, but their with_mark entries
            ' below are still drawn.
            if(graphic_object_type = enumGraphicObjectType.UsekObjekt) then
                hDc.DrawLines(pStroke,arrPoints)
            ElseIf(graphic_object_type = enumGraphicObjectType.LINESTRING3D) then
                ' An arc's vertexes are points along it, as its length and buffer take them.
                hDc.DrawLines(pStroke,arrPoints)
            ElseIf(graphic_object_type = enumGraphicObjectType.GRIP) then
                Dim arrTempPoints As Point() = nothing
                ' The curve is drawn through the points GetPointsOf_BAZIER puts into
                ' arrTempPoints, while the marks further down still follow the original arrPoints.
                unEdPointsOfCurves.GetPointsOf_BAZIER(arrPoints,arrTempPoints)
                hDc.DrawLines(pStroke,arrTempPoints)
            ElseIf(graphic_object_type = enumGraphicObjectType.enumPolygon) then
                hDc.DrawPolygon(pStroke,arrPoints)
            ElseIf(graphic_object_type = enumGraphicObjectType.BOX) then
                ' A box and an ellipse use only the first two points as opposite corners of the
                ' bounding rectangle. Any further points are ignored.
                Dim rect As Rectangle=Rectangle.FromLTRB(arrPoints(0).X,arrPoints(0).Y,arrPoints(1).X,arrPoints(1).Y)
                hDc.DrawRectangle(pStroke,rect)
            ElseIf(graphic_object_type = enumGraphicObjectType.ELLIPSE) then
                Dim rect As Rectangle=Rectangle.FromLTRB(arrPoints(0).X,arrPoints(0).Y,arrPoints(1).X,arrPoints(1).Y)
                hDc.DrawEllipse(pStroke,rect)
            End If
            ' Marks are placed by DrawUnEdStyleWithMarkOnDC for each entry, in list order, after
            ' the stroke, so they are painted over it.
            If mLine.WithMark.Count > 0 Then
                for i=0 To mLine.WithMark.Count-1
                    DrawUnEdStyleWithMarkOnDC(mLine.WithMark(i),arrPoints,hDc,canvasScaleRate,canvasCurrentScale,NoPixelsInMM,mark_size,thema_style)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws each with_line entry as its own line style along a copy of arrPoints offset by
    ''' AxisSeparation × rate, and then places the multi-line's own with_mark entries along the
    ''' unshifted centre path.
    ''' </summary>
    Friend Sub DrawUnEdStyleMultiLineOnDC(hDc As Graphics, multiline_name As String, arrPoints As Point(), canvasScaleRate As Double, canvasCurrentScale As Single, NoPixelsInMM As Double, style As IGraphicObjectEdgeStyle, graphic_object_type As enumGraphicObjectType,Optional mark_size As Single = 0,Optional ByRef thema_style As IGraphicObjectEdgeStyle = Nothing)
        if StyleMultilines.ContainsKey(multiline_name) AndAlso  arrPoints.Length >= 2 then
            Dim rate As Double = canvasScaleRate*(canvasCurrentScale/100.0)
            Dim tmpMultiLine As clsUnEdStyleMultiline = StyleMultilines(multiline_name)
            If(tmpMultiLine.WithLine IsNot Nothing) AndAlso (tmpMultiLine.WithLine.Count > 0) Then
                Dim i As Integer
                Dim offset As Single
                ' The working array has the same length as arrPoints and is reused for every
                ' with_line entry.
                Dim tmpPointArr As Point() = new Point(arrPoints.Length-1){}
                for i=0 To tmpMultiLine.WithLine.Count-1
                    ' Each pass starts again from a fresh copy of arrPoints before OffsetPolyLine
                    ' works on it, so each offset is measured from the centre path and not from
                    ' the previous line.
                    arrPoints.CopyTo(tmpPointArr,0)
                    ' Example: rate 0.5 and AxisSeparation 4 give an offset of 2.
                    offset=rate*tmpMultiLine.WithLine(i).AxisSeparation
                    unEdMath.OffsetPolyLine(tmpPointArr,offset)
                    DrawUnEdStyleLineOnDC(hDc,tmpMultiLine.WithLine(i).Name,tmpPointArr,canvasScaleRate,canvasCurrentScale,NoPixelsInMM,style,graphic_object_type,mark_size,thema_style)
                Next
            End If
            If(tmpMultiLine.WithMark IsNot Nothing) AndAlso (tmpMultiLine.WithMark.Count > 0) Then
                for i As Integer=0 To tmpMultiLine.WithMark.Count-1
                    DrawUnEdStyleWithMarkOnDC(tmpMultiLine.WithMark(i),arrPoints,hDc,canvasScaleRate,canvasCurrentScale,NoPixelsInMM,mark_size,thema_style)
                Next
            End If
            tmpMultiLine=Nothing
        End If
    End Sub

    ''' <summary>
    ''' Places one with_mark along a path. When Interval is NULL_VALUE, one mark is drawn at
    ''' distance 50 along the path, shifted by Center. Otherwise marks repeat every Interval × rate
    ''' along the whole length, each turned to the local direction. A mark_size of 0 falls back to
    ''' the entry's Scale.
    ''' </summary>
    Private Sub DrawUnEdStyleWithMarkOnDC(sWithMark As clsUnEdStyleWithMark, arrPoints As Point(), hDc As Graphics, canvasScaleRate As Double, canvasCurrentScale As Single, NoPixelsInMM As Double,Optional mark_size As Single = 0,Optional ByRef thema_style As IGraphicObjectStyle = Nothing)
        Dim dAngle As Double = 0.0
        Dim frad As Double=0.0
        if arrPoints.Length >= 2 then
            If mark_size=0 Then mark_size=sWithMark.Scale
            Dim mTo As Point
            if(sWithMark.Interval=NULL_VALUE) then
                mTo=arrPoints(0)
                If arrPoints.Length > 1 then
                    Dim m As Integer = 0
                    ' The index m, handed to both unEdMath calls, ties the mark's position to the
                    ' segment whose angle is taken, so the mark follows the path's direction at
                    ' that spot.
                    mTo=unEdMath.PointOnPolylineFromDistance(arrPoints,50.0,m,True)
                    dAngle=unEdMath.AngleOfLine(arrPoints,m,false)
                    ' Angles of 360 or more are reduced once by 360, then converted from degrees
                    ' to the radians DrawUnEdStyleMarkOnDC expects.
                    If(dAngle >= 360) then dAngle=dAngle-360
                    frad = dAngle * Math.PI / 180.0
                End If
                DrawUnEdStyleMarkOnDC(hDc,sWithMark.Name, mTo.X,mTo.Y,mark_size,canvasScaleRate,canvasCurrentScale,NoPixelsInMM,frad,sWithMark.Center,thema_style,(thema_style IsNot Nothing))
            Else
                Dim rate As Double = canvasScaleRate*(canvasCurrentScale/100)
                Dim length As Double = unEdMath.LengthOfPolyline(arrPoints)
                ' The first mark sits half an interval in, plus the mark's origin X, both in
                ' canvas units. For example, Interval 100, rate 0.5 and origin X 10 give d = 25 +
                ' 5 = 30, and later marks fall at 80, 130 and so on while d stays below the
                ' length. This path requires the name to exist in StyleMarks.
                Dim d As Double = (sWithMark.Interval*rate)/2+StyleMarks(sWithMark.Name).Definition.Origin.X*rate
                Dim m As Integer = 0
                mTo=arrPoints(0)
                Do While d<length
                    ' A negative start, which a negative origin X can cause, skips placements
                    ' until d reaches 0.
                    If d>=0.0 then
                        mTo=unEdMath.PointOnPolylineFromDistance(arrPoints,d,m,False)
                        ' A returned point of (0, 0) is treated as "no point" and skipped.
                        If (mTo.X<>0) OrElse (mTo.Y<>0) then
                            dAngle=unEdMath.AngleOfLine(arrPoints,m,false)
                            If(dangle >= 360) then dAngle=dAngle-360
                            frad = dAngle * Math.PI / 180.0
                            ' A non-zero origin Y moves the placement point using the segment
                            ' angle before drawing.
                            If StyleMarks(sWithMark.Name).Definition.Origin.Y <> 0 Then mTo=unEdMath.ShiftPointOverAndAlongVector(mTo,New Point(0,StyleMarks(sWithMark.Name).Definition.Origin.Y),Frad)
                            ' Repeated marks pass a mark_shift of 0, so Center does not apply on
                            ' this path, unlike the single placement above.
                            DrawUnEdStyleMarkOnDC(hDc,sWithMark.Name, mTo.X,mTo.Y,mark_size,canvasScaleRate,canvasCurrentScale,NoPixelsInMM,Frad,0,thema_style,(thema_style IsNot Nothing))
                        End If
                    End If
                    d=d+sWithMark.Interval*rate
                Loop
            End If
        End If
    End Sub
#End Region

#Region "other"
    ''' <summary>
    ''' Appends one primitive built from a drawn feature to a mark, chosen by its geometry type: a
    ''' UsekObjekt becomes a polyline, a polygon becomes a shape, and an ellipse becomes a circle.
    ''' Its Position is the current count of its list, so it is drawn after the existing ones at
    ''' that index. Any other type adds nothing. IsScalable is set only when no exception occurred.
    ''' </summary>
    Friend Sub UpdateUnEdStyleMarkByFeature(mark As clsUnEdStyleMark, f As IFeature, Optional bIsScalable As Boolean = False)
        Try
            With f
            Select Case .GraphicObject.Type
                Case enumGraphicObjectType.UsekObjekt
                    Dim tmplist As List(Of clsUnEdStylePolyline) = mark.Definition.PolylineList
                    ' The primitive is fully built before Add, so a failing cast of the feature's
                    ' style throws before the list changes, and the Catch leaves the mark as it
                    ' was.
                    Dim xTmp As clsUnEDStylePolyline = GetUnEdStylePolylineFromFeature(f)
                    xTmp.Position = tmplist.Count
                    tmplist.add(xTmp)
                    mark.Definition.PolylineList=tmplist
                Case enumGraphicObjectType.enumPolygon
                    Dim tmplist As List(Of clsUnEdStyleShape) = mark.Definition.ShapeList
                    Dim xTmp As clsUnEDStyleShape = GetUnEdStyleShapeFromFeature(f)
                    xTmp.Position = tmplist.Count
                    tmplist.add(xTmp)
                    mark.Definition.ShapeList=tmplist
                Case enumGraphicObjectType.ELLIPSE
                    Dim tmplist As List(Of clsUnEdStyleCircle) = mark.Definition.CircleList
                    Dim xTmp As clsUnEDStyleCircle = GetUnEdStyleCircleFromFeature(f)
                    xTmp.Position = tmplist.Count
                    tmplist.add(xTmp)
                    mark.Definition.CircleList=tmplist
                ' These types are listed only to add nothing. Types that are not listed behave the
                ' same way.
                Case enumGraphicObjectType.None,enumGraphicObjectType.POINT,enumGraphicObjectType.enumText,enumGraphicObjectType.LINESTRING3D

            End Select
            mark.IsScalable=bIsScalable
        End With
        Catch ex As Exception
            GlobalWriteError("unEdStyle:UpdateUnEdStyleMarkByFeature", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the feature's vertices into mark units by multiplying by 1000 and rounding. For
    ''' example, (0.0127, -0.004) becomes (13, -4). The pen is copied from the feature's edge style.
    ''' </summary>
    Private Function GetUnEdStylePolylineFromFeature(f As IFeature) As clsUnEdStylePolyline
        Dim mPolyline As New clsUnEdStylePolyline
        with f
        Dim n As integer = .GraphicObject.Vertexes.Count-1
        Dim mPointArr As Point() = new Point(n){}
        dim tmpPoint As Point
        for i As Integer=0 To n
            tmpPoint.X=CInt(1000.0*.GraphicObject.Vertexes(i).X)
            tmpPoint.Y=CInt(1000.0*.GraphicObject.Vertexes(i).Y)
            mPointArr(i)=tmpPoint
        Next
        mPolyline.PointArray=mPointArr
        ' The feature's style must be a clsGraphicObjectEdgeStyle, otherwise the cast throws to
        ' UpdateUnEdStyleMarkByFeature.
        mPolyline.Pen.Copy(CType(.Style,clsGraphicObjectEdgeStyle).Pen)
        End with
        return mPolyline
    End Function
    ''' <summary>
    ''' Same vertex conversion as the polyline, with the pen and the brush copied from the feature's
    ''' region style.
    ''' </summary>
    Private Function GetUnEdStyleShapeFromFeature(f As IFeature) As clsUnEdStyleShape
        Dim mShape As New clsUnEdStyleShape
        with f
        Dim n As integer = .GraphicObject.Vertexes.Count-1
        Dim mPointArr As Point() = new Point(n){}
        dim tmpPoint As Point
        for i As Integer=0 To n
            tmpPoint.X=CInt(1000.0*.GraphicObject.Vertexes(i).X)
            tmpPoint.Y=CInt(1000.0*.GraphicObject.Vertexes(i).Y)
            mPointArr(i)=tmpPoint
        Next
        mShape.PointArray=mPointArr
        mShape.Pen.Copy(CType(.Style,clsGraphicObjectRegionStyle).Pen)
        mShape.Brush.Copy(CType(.Style,clsGraphicObjectRegionStyle).Brush)
        End with
        return mShape
    End Function
    ''' <summary>
    ''' Builds a circle in mark units. Two vertices are treated as bounding corners, with the centre
    ''' at their midpoint and the radius at half the larger span. Otherwise the first vertex is the
    ''' centre and the radius comes from the style's Diameter.
    ''' </summary>
    Private Function GetUnEdStyleCircleFromFeature(f As IFeature) As clsUnEdStyleCircle
        Dim mCircle As New clsUnEdStyleCircle
        ' Point is a structure, so this is a working value. Changes reach the circle only through
        ' the assignment to Origin further down.
        Dim point as System.Drawing.Point = mCircle.origin
        with f
        ' Example: vertices (0, 0) and (0.01, 0.006) give origin (5, 3) and radius CInt(1000 ×
        ' 0.01 / 2) = 5. With one vertex and a Diameter of 0.008, the radius is 4.
        If .GraphicObject.Vertexes.Count = 2 Then
            point.X  = CInt(1000*(.GraphicObject.Vertexes(0).X+.GraphicObject.Vertexes(1).X)/2)
            point.Y  = CInt(1000*(.GraphicObject.Vertexes(0).Y+.GraphicObject.Vertexes(1).Y)/2)
        Else
            point.X=CInt(1000.0*.GraphicObject.Vertexes(0).X)
            point.Y=CInt(1000.0*.GraphicObject.Vertexes(0).Y)
        End IF
        mCircle.Origin=point
        If .GraphicObject.Vertexes.Count = 2 Then
            dim span_x As Double = Math.Abs(.GraphicObject.Vertexes(0).X-.GraphicObject.Vertexes(1).X)
            dim span_y As Double = Math.Abs(.GraphicObject.Vertexes(0).Y-.GraphicObject.Vertexes(1).Y)
            mCircle.Radius=CInt(1000*Math.Max(span_x,span_y)/2)
        Else
            mCircle.Radius=CInt(1000*CType(.Style,clsGraphicObjectRegionStyle).Diameter/2)
        End if

        mCircle.Pen.Copy(CType(.Style,clsGraphicObjectRegionStyle).Pen)
        mCircle.Brush.Copy(CType( .Style,clsGraphicObjectRegionStyle).Brush)
        End With
        return mCircle
    End Function
    ''' <summary>
    ''' Copies a colour into the pen's own colour object and writes it back through Color. The width
    ''' is changed only when the argument is positive, so the default of 0 keeps the pen's current
    ''' width.
    ''' </summary>
    Private Sub CopyColorToObject(source As IColor, ByRef target as IPen,Optional width As single = 0.0)
        Try
            Dim tmpO As IPen = target
            dim tmpC As IColor=tmpO.color
            tmpC.Copy(source)
            tmpO.Color = tmpC
            if width > 0 then tmpO.Width=width
            target = tmpO
        Catch ex As Exception
            GlobalWriteError("unEdMain:CopyColorToObject", ex)
        End Try
    End Sub
#End Region

End Module
