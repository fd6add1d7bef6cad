Imports System.Drawing.Drawing2D
Imports sellaTia.TypeLib

Namespace MainProgram
    ''' <summary>
    ''' The STYLE columns hold a style as bytes; it must come back with its pen, brush and colours.
    ''' </summary>
    Public Class StyleBytesTests
        ''' <summary>
        ''' Each style is turned into bytes and straight back, and the copy's parts are compared.
        ''' Colours are compared by ToArgb because Color equality also compares the name, so
        ''' Color.Navy would not equal the same value read back from numbers.
        ''' </summary>
        <Fact>
        Public Sub EdgeAndRegionStylesComeBackFromTheirBytes()
            Dim edge As IGraphicObjectEdgeStyle = New Global.sellaTia.Style.clsGraphicObjectEdgeStyle
            ' An alpha of 200 and a fractional width of 2.5 check that the bytes keep transparency
            ' and fractions, not only whole opaque values.
            edge.Pen = New Global.sellaTia.Style.clsPen(DashStyle.Dash, 2.5F, Color.FromArgb(200, 10, 20, 30))
            edge.unEdEdgeStyle = "sewer"
            ' The two calls are nested, so only the bytes carry the style from edge to e.
            Dim e As IGraphicObjectEdgeStyle = Global.sellaTia.unEdFeatures.GetGraphicObjectStyleFromByteArray(Global.sellaTia.unEdFeatures.GetByteArrayFromGraphicObjectStyle(edge))
            Assert.Equal(DashStyle.Dash, e.Pen.DashStyle)
            Assert.Equal(2.5F, e.Pen.Width)
            Assert.Equal(Color.FromArgb(200, 10, 20, 30).ToArgb, e.Pen.Color.GetColor.ToArgb)
            Assert.Equal("sewer", e.unEdEdgeStyle)

            Dim region As IGraphicObjectRegionStyle = New Global.sellaTia.Style.clsGraphicObjectRegionStyle
            region.Pen = New Global.sellaTia.Style.clsPen(DashStyle.Solid, 1, Color.Navy)
            ' The fore and back colours differ, and the back one has alpha 128, so a swapped pair
            ' or a lost alpha channel fails the checks below.
            region.Brush = New Global.sellaTia.Style.clsBrush(enumBrushType.Hatched, Color.Red, Color.FromArgb(128, 0, 255, 0), HatchStyle.DiagonalCross)
            Dim r As IGraphicObjectRegionStyle = Global.sellaTia.unEdFeatures.GetGraphicObjectStyleFromByteArray(Global.sellaTia.unEdFeatures.GetByteArrayFromGraphicObjectStyle(region))
            Assert.Equal(Color.Navy.ToArgb, r.Pen.Color.GetColor.ToArgb)
            Assert.Equal(enumBrushType.Hatched, r.Brush.Type)
            Assert.Equal(HatchStyle.DiagonalCross, r.Brush.HatchStyle)
            Assert.Equal(Color.Red.ToArgb, r.Brush.ForeColor.GetColor.ToArgb)
            Assert.Equal(Color.FromArgb(128, 0, 255, 0).ToArgb, r.Brush.BackColor.GetColor.ToArgb)
        End Sub
    End Class
End Namespace
