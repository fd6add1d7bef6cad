Imports System.IO
Imports System.Reflection
Imports sellaTia.Style
Imports sellaTia.TypeLib

Namespace Style

    ''' <summary>
    ''' The style library as the main program holds it: New Style.Style loads unEdStyle.xml from the
    ''' application data folder that the host service names (unEdMain), and the style dialog draws its
    ''' marks and lines onto a Graphics (unEdFrmStyle).
    ''' </summary>
    Public Class StyleLibraryTests

        ''' <summary> Stands for the main program's unEdServis, which the library binds late. </summary>
        Public Class HostService
            Public AppData As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
            Public Errors As New List(Of String)
            Public Function GetDirectoryName_SpecialFolderApplicationData() As String
                Return AppData
            End Function
            Public Function GetLanguageCorrectTextOfItem(item As String) As String
                Return item
            End Function
            Public Sub ReportError(part As String, procedure As String, ex As Exception, info As String)
                Errors.Add(procedure & ": " & ex.Message)
            End Sub
        End Class

        ' A blue disc with a red rim, radius 500 units; a red line 3 wide carrying the disc half way; a red dashed line 1 wide.
        Private Const StyleXml As String =
            "<uned_style><MARKS><mark name=""disc""><definition><circle radius=""500"">" &
            "<pen dash_style=""0"" width=""1""><color a=""255"" r=""255"" g=""0"" b=""0""/></pen>" &
            "<brush type=""1""><back_color a=""255"" r=""0"" g=""0"" b=""255""/></brush>" &
            "</circle></definition></mark></MARKS>" &
            "<LINES><line name=""red""><pen dash_style=""0"" width=""3""><color a=""255"" r=""255"" g=""0"" b=""0""/></pen>" &
            "<with_mark name=""disc""/></line>" &
            "<line name=""dash""><pen dash_style=""5"" width=""1""><color a=""255"" r=""255"" g=""0"" b=""0""/>" &
            "<dash_array><point x=""4"" y=""4""/></dash_array></pen></line></LINES></uned_style>"

        ' 0.4 pixels in a mm: a mark unit is 0.04 px, so the disc's radius is 20 px.
        Private Const NoPixelsInMM As Double = 0.4

        Private ReadOnly host As New HostService
        Private ReadOnly library As sellaTia.Style.Style
        Private ReadOnly bmp As New Bitmap(100, 100)
        Private ReadOnly g As Graphics = Graphics.FromImage(bmp)

        Public Sub New()
            Directory.CreateDirectory(host.AppData)
            File.WriteAllText(Path.Combine(host.AppData, "unEdStyle.xml"), StyleXml)
            GetType(sellaTia.Style.Style).Assembly.GetType("sellaTia.Style.unEdStyleMain").GetField("unEdService", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, host)
            library = New sellaTia.Style.Style
            g.Clear(Color.White)
        End Sub

        Private Function PixelAt(x As Integer, y As Integer) As Integer
            g.Flush()
            Return bmp.GetPixel(x, y).ToArgb
        End Function

        <Fact>
        Public Sub Mark_LoadsFromStyleFile_AndDrawsItsCircle()
            Assert.True(library.StyleMarks.ContainsKey("disc"))
            library.DrawUnEdStyleMarkOnDC(g, "disc", 50, 50, 0, 1.0, 1000, NoPixelsInMM, 0, 0, Nothing, False)
            Assert.Equal(Color.Blue.ToArgb, PixelAt(50, 50))
            Assert.Equal(Color.Red.ToArgb, PixelAt(30, 50))
            Assert.Equal(Color.White.ToArgb, PixelAt(25, 50))
            Assert.Empty(host.Errors)
        End Sub

        <Fact>
        Public Sub Line_LoadsFromStyleFile_AndDrawsWithItsMarkHalfWay()
            Dim line As Point() = {New Point(0, 50), New Point(100, 50)}
            library.DrawUnEdStyleLineOnDC(g, "red", line, 1.0, 1000, NoPixelsInMM, New clsGraphicObjectEdgeStyle, enumGraphicObjectType.UsekObjekt)
            Assert.Equal(Color.Red.ToArgb, PixelAt(10, 51))
            Assert.Equal(Color.Blue.ToArgb, PixelAt(50, 40))
            Assert.Equal(Color.White.ToArgb, PixelAt(10, 55))
            ' The dashed line's pattern 4, 4 is scaled by the zoom, 1.0 * 1000 / 100, to dashes and gaps of 40 px.
            library.DrawUnEdStyleLineOnDC(g, "dash", {New Point(0, 80), New Point(100, 80)}, 1.0, 1000, NoPixelsInMM, New clsGraphicObjectEdgeStyle, enumGraphicObjectType.UsekObjekt)
            Assert.Equal(Color.Red.ToArgb, PixelAt(14, 80))
            Assert.Equal(Color.White.ToArgb, PixelAt(50, 80))
            ' An arc is drawn through its vertexes, as the program measures and buffers it.
            library.DrawUnEdStyleLineOnDC(g, "red", {New Point(0, 20), New Point(50, 5), New Point(100, 20)}, 1.0, 1000, NoPixelsInMM, New clsGraphicObjectEdgeStyle, enumGraphicObjectType.LINESTRING3D)
            Assert.Equal(Color.Red.ToArgb, PixelAt(10, 17))
            Assert.Empty(host.Errors)
        End Sub

        <Fact>
        Public Sub UnknownStyleName_DrawsNothing()
            library.DrawUnEdStyleMarkOnDC(g, "no such mark", 50, 50, 0, 1.0, 1000, NoPixelsInMM)
            library.DrawUnEdStyleLineOnDC(g, "no such line", {New Point(0, 50), New Point(100, 50)}, 1.0, 1000, NoPixelsInMM, New clsGraphicObjectEdgeStyle, enumGraphicObjectType.UsekObjekt)
            Assert.Equal(Color.White.ToArgb, PixelAt(50, 50))
            Assert.Empty(host.Errors)
        End Sub

        <Fact>
        Public Sub Pen_SavedAndLoadedBack_KeepsWidthColourAndDashes()
            Dim pen As New clsPen(Drawing2D.DashStyle.Solid, 3, Color.Red)
            pen.DashStyle = Drawing2D.DashStyle.Custom
            pen.DashPattern = New List(Of Single) From {4, 2}
            Dim loaded As clsPen = library.LoadElementPEN(library.SaveElementPEN(New Xml.XmlDocument, pen))
            Assert.Equal(3.0F, loaded.Width)
            Assert.Equal(Color.Red.ToArgb, loaded.Color.GetColor.ToArgb)
            Assert.Equal(New Single() {4, 2}, loaded.DashPattern.ToArray)
            ' A pattern given to a solid pen, as an OGR style string's p: gives one, makes it dashed.
            pen = New clsPen(Drawing2D.DashStyle.Solid, 3, Color.Red)
            pen.DashPattern = New List(Of Single) From {4, 2}
            Assert.Equal(New Single() {4, 2}, library.LoadElementPEN(library.SaveElementPEN(New Xml.XmlDocument, pen)).DashPattern.ToArray)
            Assert.Empty(host.Errors)
        End Sub

        <Fact>
        Public Sub Pen_WithoutDashStyle_KeepsWidthAndColour()
            Dim doc As New Xml.XmlDocument
            doc.LoadXml("<pen width=""3""><color a=""255"" r=""255"" g=""0"" b=""0""/></pen>")
            Dim loaded As clsPen = library.LoadElementPEN(doc.DocumentElement)
            Assert.Equal(3.0F, loaded.Width)
            Assert.Equal(Color.Red.ToArgb, loaded.Color.GetColor.ToArgb)
            Assert.Empty(host.Errors)
        End Sub

        <Fact>
        Public Sub Brush_SwitchedToNoBrushAndBackToSolid_KeepsItsColour()
            Dim brush As New clsBrush With {.BackColor = New clsColor(Color.Red)}
            brush.Type = enumBrushType.NoBrush
            brush.Type = enumBrushType.SolidColor
            Assert.Equal(Color.Red.ToArgb, DirectCast(brush.GetBrush, SolidBrush).Color.ToArgb)
        End Sub
    End Class
End Namespace
