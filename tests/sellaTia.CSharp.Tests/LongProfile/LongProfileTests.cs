using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using sellaTia.LongProfile;
using Xunit;

namespace sellaTia.CSharp.Tests.LongProfile
{
    /// <summary>
    /// A sewer path as the sewer plug-in hands it in: manholes S1 -> S2 -> S3 (flow towards S3), link L1
    /// straight (50 m), link L2 along a route with one bend (30 m + 40 m). Stationing starts at S3.
    /// </summary>
    public class LongProfileTests
    {
        private static sellaTiaLongProfile NewProfile(float l2_end_depth)
        {
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            string dir = Path.GetDirectoryName(typeof(sellaTiaLongProfile).Assembly.Location);
            sellaTiaLongProfile lp = new sellaTiaLongProfile(Path.Combine(dir, "sellaTiaLongProfileSewer.xml"));
            lp.NodeAdd("S1", 0, 0, 250.0f, 2.0f, 1.0f, 0);
            lp.NodeAdd("S2", 30, 40, 249.5f, 2.2f, 1.0f, 0);
            lp.NodeAdd("S3", 60, 80, 249.0f, 2.3f, 1.0f, 0);
            lp.LinkAdd("L1", "S1", "S2", 2.0f, 2.2f, 0.3f, 0.3f, 0);
            lp.LinkAdd("L2", "S2", "S3", 2.2f, l2_end_depth, 0.3f, 0.3f, 0);
            lp.LinkRouteUpdate("L2", new List<cPoint3D> { new cPoint3D(30, 40, 247.3f), new cPoint3D(60, 40, 247.0f), new cPoint3D(60, 80, 249.0f - l2_end_depth) });
            lp.AddSectionLink("L1");
            lp.AddSectionLink("L2");
            lp.SetStartStationing(100.0f);
            lp.RedrawCanvas(new Rectangle(0, 0, 1000, 700));
            return lp;
        }

        private static string[] DxfOf(sellaTiaLongProfile lp)
        {
            string file = Path.GetTempFileName();
            lp.DXFToFile(file);
            return File.ReadAllLines(file).Select(l => l.Trim()).ToArray();
        }

        [Fact]
        public void Stationing_RunsUpstreamFromStartAlongRoutes_AndTablesShowTheLevels()
        {
            sellaTiaLongProfile lp = NewProfile(2.3f);

            Assert.Equal(100.0f, (float)lp.GetNodeAttribute("S3", "Stationing"), 3);
            Assert.Equal(170.0f, (float)lp.GetNodeAttribute("S2", "Stationing"), 3);
            Assert.Equal(220.0f, (float)lp.GetNodeAttribute("S1", "Stationing"), 3);
            string[] dxf = DxfOf(lp);
            Assert.Contains("250.00", dxf);
            Assert.Contains("249.50", dxf);
            Assert.Contains("249.00", dxf);

            // A bypass pipe S1 -> S3, updated as a side pipe after the path, stays a side link.
            lp.LinkAdd("L3", "S1", "S3", 2.0f, 2.3f, 0.3f, 0.3f, 0);
            lp.LinkUpdate("L3", "S1", "S3");
            lp.RedrawCanvas(new Rectangle(0, 0, 1000, 700));
            Assert.Equal(170.0f, (float)lp.GetNodeAttribute("S2", "Stationing"), 3);
            Assert.Equal(220.0f, (float)lp.GetNodeAttribute("S1", "Stationing"), 3);

            // L1 picked a second time: the redraw ends, and the path stays S1 -> S2 -> S3.
            lp.AddSectionLink("L1");
            Assert.True(System.Threading.Tasks.Task.Run(() => lp.RedrawCanvas(new Rectangle(0, 0, 1000, 700))).Wait(20000), "redraw did not end");
            Assert.Equal(220.0f, (float)lp.GetNodeAttribute("S1", "Stationing"), 3);
        }

        [Fact]
        public void CrossSection_WhoseBedIsItsLastPoint_GivesTheNodeItsDepthToTheBed()
        {
            sellaTiaLongProfile lp = NewProfile(2.3f);
            var cs = new List<cCrossSectionPoint> { new cCrossSectionPoint(0, 0, 250.0f, 0), new cCrossSectionPoint(1, 0, 248.0f, 1), new cCrossSectionPoint(2, 0, 246.0f, 2) };
            lp.NodeCrossSectionUpdate("S2", cs);

            Assert.Equal(3.5f, (float)lp.GetNodeAttribute("S2", "DepthOrHeight"), 3);
            Assert.Equal(2, cs[2].type);
        }

        [Fact]
        public void DataCheck_ReportsTheLinkWhoseBottomRisesAgainstTheFlow()
        {
            // L2 leaves S2 at 247.30 and reaches S3 at 247.50.
            sellaTiaLongProfile lp = NewProfile(1.5f);
            string report = Path.Combine(Path.GetTempPath(), "sellaTiaLongProfileDataCheck.txt");
            File.Delete(report);

            lp.DataCheckAndReport();

            string[] lines = File.ReadAllLines(report);
            Assert.Contains(lines, l => l.StartsWith("L2: Warning: slope"));
            Assert.DoesNotContain(lines, l => l.StartsWith("L1:"));

            // The sewer check dialog: its node group keeps room for the last designer check box.
            using (unEdLPDataCheckSewer dialog = new unEdLPDataCheckSewer())
            {
                dialog.Show();
                CheckBox diameter = (CheckBox)dialog.GetType().GetField("cbNodeInOutDiameter", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(dialog);
                Assert.True(diameter.Bottom <= diameter.Parent.Height, diameter.Bottom + " > " + diameter.Parent.Height);
            }
        }

        [Fact]
        public void DataPanel_EditOfAPickedNode_ChangesTheNode_WithNoViewPanel()
        {
            sellaTiaLongProfile lp = NewProfile(2.3f);
            sellaTiaLPData data = lp.GetDataDialogue(false);
            BindingFlags hidden = BindingFlags.Instance | BindingFlags.NonPublic;
            // S2 picked on the canvas, the host having no edit handler of its own.
            object s2 = ((System.Collections.IList)lp.GetType().GetField("ListOfNodes", hidden).GetValue(lp))[1];
            lp.GetType().GetMethod("MyCanvas_OnEvent_EditNode", hidden).Invoke(lp, new object[] { s2 });

            GridItem root = ((PropertyGrid)data.GetType().GetField("propGrid", hidden).GetValue(data)).SelectedGridItem;
            while (root.Parent != null) root = root.Parent;
            GridItem depth = root.GridItems.Cast<GridItem>().SelectMany(c => c.GridItems.Cast<GridItem>()).First(i => i.PropertyDescriptor.Name == "m_depth");
            depth.GetType().GetMethod("SetValue").Invoke(depth, new object[] { 2.5f, null });

            Assert.Equal(2.5f, (float)lp.GetNodeAttribute("S2", "DepthOrHeight"), 3);
        }

        [Fact]
        public void DXF_HoldsTheTopAndBottomLineOfEachLink()
        {
            string[] dxf = DxfOf(NewProfile(2.3f));

            Assert.Contains("ENTITIES", dxf);
            // A LINE entity: "LINE", then group 8 with its layer.
            int lines_of_links = Enumerable.Range(0, dxf.Length - 2).Count(i => dxf[i] == "LINE" && dxf[i + 2] == "Link");
            Assert.Equal(6, lines_of_links);
            Assert.Equal("EOF", dxf[dxf.Length - 1]);
        }

        [Fact]
        public void UniformSlope_DeepensTheStartToTheMinimumCover_AndMeetsTheInvertAtTheRangeEnd()
        {
            // L2 reaches S3 only 1.50 m deep (duct 0.30 m + cover 1.80 m needs 2.10 m); L0 (S0 -> S1)
            // lies beyond the range S3 .. S1, whose end invert is 248.00.
            sellaTiaLongProfile lp = NewProfile(1.5f);
            lp.NodeAdd("S0", 0, -60, 251.0f, 2.0f, 1.0f, 0);
            lp.LinkAdd("L0", "S0", "S1", 2.0f, 2.0f, 0.3f, 0.3f, 0);
            lp.AddSectionLink("L0");
            lp.RedrawCanvas(new Rectangle(0, 0, 1000, 700));
            lp.GetViewDialogue(false);
            sellaTiaLPTools tools = lp.GetToolsDialogue(false);
            BindingFlags hidden = BindingFlags.Instance | BindingFlags.NonPublic;

            tools.GetType().GetMethod("btnUniformSlope_Click", hidden).Invoke(tools, new object[] { null, System.EventArgs.Empty });
            ((ComboBox)tools.GetType().GetField("cbEnd", hidden).GetValue(tools)).SelectedIndex = 2;
            tools.GetType().GetMethod("btnApply_Click", hidden).Invoke(tools, new object[] { null, System.EventArgs.Empty });

            // 5 per mille from 246.90 at S3: 247.25 at S2, and the 0.50 m left over is one step at S2.
            Assert.Equal(2.25f, (float)lp.GetNodeAttribute("S2", "DepthOrHeight"), 3);
            Assert.Equal(2.0f, (float)lp.GetNodeAttribute("S1", "DepthOrHeight"), 3);
        }
    }
}
