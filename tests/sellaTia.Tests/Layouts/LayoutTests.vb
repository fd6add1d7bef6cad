Imports System.IO
Imports System.Windows.Forms
Imports sellaTia.TypeLib

Namespace Layouts

    ''' <summary>
    ''' Print layouts, printing and the Help menu, in the main window with tests/data/start_network.xml open
    ''' (map window "Network" of nodes and pipes). No printer is installed here, and the menu's Print sits
    ''' behind the licence: the page is drawn by what the print page calls, into a bitmap of the page.
    ''' </summary>
    Public Class LayoutTests


        Private ReadOnly main As unEdMDIForm

        Public Sub New()
            main = MainWindow.Form()
            ApplicationInfo.ProjectName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "data", "start_network.xml")
            main.OpenApplicationInfoProjectName()
        End Sub

        ''' <summary>
        ''' Runs an action that opens pick lists (unEdFrmList); each list gets the next item chosen and OK.
        ''' </summary>
        Private Shared Sub AnswerLists(action As Action, ParamArray items() As String)
            Dim queue As New Queue(Of String)(items)
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       For Each l As unEdFrmList In Application.OpenForms.OfType(Of unEdFrmList).ToArray
                                           If l.Visible AndAlso queue.Count > 0 Then
                                               l.lstList.SelectedIndex = l.lstList.Items.IndexOf(queue.Dequeue)
                                               l.DialogResult = DialogResult.OK
                                           End If
                                       Next
                                   End Sub
                t.Start()
                action()
            End Using
        End Sub

        ''' <summary>
        ''' Non-white pixels of the image inside and outside the given rectangles.
        ''' </summary>
        Private Shared Function CountDrawn(bmp As Bitmap, ParamArray frames() As Rectangle) As Integer()
            Dim counts(frames.Length) As Integer
            For x As Integer = 0 To bmp.Width - 1
                For y As Integer = 0 To bmp.Height - 1
                    If bmp.GetPixel(x, y).ToArgb <> Color.White.ToArgb Then
                        Dim i As Integer = Array.FindIndex(frames, Function(f) f.Contains(x, y))
                        counts(If(i < 0, frames.Length, i)) += 1
                    End If
                Next
            Next
            Return counts
        End Function

        <Fact>
        Public Sub MapAndLegendInserted_AreDrawnInTheirFramesOnAnA4Page()
            Dim thema As New structThematicMap With {.name = "levels", .src_table = "nodes", .src_column = "level", .thema_type = 1, .num_ranges = 2}
            thema.RangeArray = {New structThematicMapRange With {.description = "low", .min_value = 0, .max_value = 250, .Style = CreateNewGraphicObjectStyle(enumFeatureType.Point)},
                                New structThematicMapRange With {.description = "high", .min_value = 250, .max_value = 300, .Style = CreateNewGraphicObjectStyle(enumFeatureType.Point)}}
            objThematicMaps.Add(thema)
            ' without a printer the page is A4 portrait, in hundredths of an inch
            Dim layout As New unEdReportLayout With {.Name = "Sheet", .ShowMargins = False}
            Assert.Equal({827, 1169}, {layout.Page.Width, layout.Page.Height})
            objReportLayouts.Add(layout.Name, layout)

            ' frames dragged in pixels of the screen, as the layout window hands them on: map 20-190 x 20-140 mm,
            ' legend 20-100 x 150-190 mm
            Dim px As Single = Get_NoPXInMM_X()
            Dim drag = Function(l As Integer, t As Integer, r As Integer, b As Integer) New Point() {New Point(CInt(l * px), CInt(t * px)), Nothing, New Point(CInt(r * px), CInt(b * px))}
            AnswerLists(Sub() layout.InsertLayoutObject(drag(20, 20, 190, 140), enumLayoutObjectType.Plan), "Network")
            AnswerLists(Sub() layout.InsertLayoutObject(drag(20, 150, 100, 190), enumLayoutObjectType.ThemaLegend), "levels (nodes)")
            Dim map As unEdLayoutObject = layout.ListOfLayoutObjects(0)
            Assert.Equal({"Network", "levels (nodes)"}, layout.ListOfLayoutObjects.Select(Function(o) o.ObjName))
            ' the map shows the network at 1:1000 from x = -20, y = 110 (the property grid's values)
            map.PlanScale = 1000
            map.ZoomLeftTop = New unEdPoint(-20, 110, 0)

            ' opened as the project explorer opens it, and drawn as the print page draws it: an A4 page at 96 dpi
            Dim frm As unEdFrmLayout = main.GetNewLayoutWindow()
            frm.ReportLayoutName = layout.Name
            Using page As New Bitmap(794, 1123), g As Graphics = Graphics.FromImage(page)
                g.Clear(Color.White)
                frm.PrinterPlotter(Point.Empty, page.Width, page.Height, g, 0, True)
                Dim mm As Double = g.DpiX / 25.4
                Dim frame = Function(l As Integer, t As Integer, r As Integer, b As Integer) Rectangle.FromLTRB(CInt(l * mm) - 2, CInt(t * mm) - 2, CInt(r * mm) + 2, CInt(b * mm) + 2)
                Dim counts() As Integer = CountDrawn(page, frame(20, 20, 190, 140), frame(20, 150, 100, 190))
                Assert.True(counts(0) > 100 AndAlso counts(1) > 100, String.Join(",", counts))
                Assert.Equal(0, counts(2))
            End Using
        End Sub

        <Fact>
        Public Sub PrintingAMapWindowToAFile_GivesANonEmptyPageImage()
            Dim plan As unEdFrmPlan = main.dockPanel.Documents.OfType(Of unEdFrmPlan)().Single(Function(p) p.PlanName = "Network")
            ' the print page of a map: A4 landscape, margins of 39 hundredths of an inch, here at 96 dpi
            Dim file As String = Path.Combine(Path.GetTempPath(), "sellaTia_print_" & Guid.NewGuid.ToString("N") & ".png")
            Try
                Using page As New Bitmap(1122, 794), g As Graphics = Graphics.FromImage(page)
                    g.Clear(Color.White)
                    plan.PrinterPlotter(New Point(37, 37), 1047, 719, g, 0, True)
                    page.Save(file, Imaging.ImageFormat.Png)
                End Using
                Using printed As New Bitmap(file)
                    Assert.Equal(New Size(1122, 794), printed.Size)
                    Assert.True(CountDrawn(printed)(0) > 0)
                End Using
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

        ''' <summary>
        ''' Help > Language lists the Lng-??.xml files and retranslates the main window and the open windows.
        ''' </summary>
        <Fact>
        Public Sub LanguageSwitch_RetranslatesTheMainWindowAndTheOpenLayout()
            ' a map window that was never shown has no table list to retranslate: only the layout stays open
            For Each plan As unEdFrmPlan In main.dockPanel.Documents.OfType(Of unEdFrmPlan).ToArray
                plan.Close()
            Next
            objReportLayouts.Add("Sheet", New unEdReportLayout With {.Name = "Sheet"})
            Dim frm As unEdFrmLayout = main.GetNewLayoutWindow()
            frm.ReportLayoutName = "Sheet"
            Assert.Equal({"Help", "Print layout Sheet"}, {main.mnuHelp.Text, frm.Text})
            Try
                AnswerLists(Sub() main.mnuHelpLanguage.PerformClick(), "Čeština")
                Assert.Equal({"Nápověda", "Tisková sestava Sheet"}, {main.mnuHelp.Text, frm.Text})
            Finally
                AnswerLists(Sub() main.mnuHelpLanguage.PerformClick(), "English")
            End Try
            Assert.Equal({"Help", "Print layout Sheet"}, {main.mnuHelp.Text, frm.Text})
        End Sub

        <Fact>
        Public Sub LicenceInfo_ShowsTheDemoLevelWithoutTheKey()
            Assert.False(bHaspKey)
            Using frm As New unEdFrmGridEdit
                frm.FillPropertyGrid(1, Nothing, Nothing)
                Dim level As DataGridViewRow = frm.DataGrid.Rows.Cast(Of DataGridViewRow).Single(Function(r) Equals(r.Cells(0).Value, UpdateLanguageOfItem("unEdFrmGridEdit.lic_version")))
                Assert.Equal("Demo", level.Cells(1).Value)
            End Using
        End Sub

    End Class

End Namespace
