/*
 * Runs the plug-in's commands through the host by command name, one test at a time, and checks the
 * drawing they leave. Each test starts the host, adds entities whose returned strings serve as
 * prompt answers, and reads the entities back afterwards. Commands that use kernel data get it
 * through psm_Vars: routes in PrTrasses, triangles in Treangles and pickets in mggtPiketsAll.
 * Tests either overwrite these or save and restore them. A pass that runs on a worker thread is
 * awaited by pumping window messages until its result shows in the drawing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using CadHost;
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_Kernel;
using Point3d = Autodesk.AutoCAD.Geometry.Point3d;
using Xunit;
using static milania.Tests.HostSetup;

namespace milania.Tests
{
    /// <summary>
    /// The host engine and the kernel keep process-wide state, so these tests run one at a time.
    /// </summary>
    [CollectionDefinition("host", DisableParallelization = true)]
    public class HostCollection { }

    /// <summary>
    /// The plug-in's commands run as the host runs them: milania loaded into the host engine, a
    /// drawing made for the test, the prompts answered from the test, the drawing checked after.
    /// </summary>
    [Collection("host")]
    public class CommandTests
    {
        /// <summary>
        /// Ground 152,37 minus network 150,12 gives 2,25, so the depth text 2,00 at (0,4) is
        /// rewritten in place. Three texts remain, none reads 2,00, and the one at (0,4) parses to
        /// 2.25 once its comma becomes a point.
        /// </summary>
        [Fact]
        public void TxtDif_RewritesWrongDepthLabel()
        {
            Host h = Start();
            string ground = Add(h, Txt("152,37", 0, 0));
            string net = Add(h, Txt("150,12", 0, 2));
            string depth = Add(h, Txt("2,00", 0, 4));
            Assert.True(h.Run("PSM_TXT_DIF", ground, net, depth));
            List<DBText> texts = Ents(h).OfType<DBText>().ToList();
            Assert.Equal(3, texts.Count);
            Assert.DoesNotContain(texts, t => t.TextString == "2,00");
            DBText fixedDepth = Assert.Single(texts, t => t.Position == new Point3d(0, 4, 0));
            Assert.Equal(2.25, double.Parse(fixedDepth.TextString.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// The section holds one borehole: an axis and the head text 1:100.5 on _PSM_LINE, an
        /// outline from y = -1 to -5 hatched with ANSI31, the layer number 2 as MText, and the soil
        /// name inside the outline.
        /// </summary>
        [Fact]
        public void Geol_DrawsBoreholeColumnFromSection()
        {
            Host h = Start();
            Add(h, new Line(new Point3d(0, 0, 0), new Point3d(0, -10, 0)), "_PSM_LINE");
            Add(h, Txt("1:100.5", 0, 0), "_PSM_LINE");
            Polyline outline = Pl(-2, -1, 2, -1, 2, -5, -2, -5);
            outline.Closed = true;
            Add(h, outline);
            Hatch sand = new Hatch();
            sand.SetHatchPattern(HatchPatternType.PreDefined, "ANSI31");
            Add(h, sand);
            using (Transaction tr = h.Database.TransactionManager.StartTransaction())
            {
                Hatch w = (Hatch)tr.GetObject(sand.ObjectId, OpenMode.ForWrite);
                w.AppendLoop(HatchLoopTypes.External, new ObjectIdCollection(new[] { outline.ObjectId }));
                tr.Commit();
            }
            MText num = new MText();
            num.Contents = "2";
            num.TextHeight = 0.5;
            num.Location = new Point3d(0.5, -2, 0);
            Add(h, num);
            Add(h, Txt("Песок", -1, -4));
            // The column is then checked as the joined label 2 Песок, a head text on layer 0, a
            // cell whose second vertex lies at x = 10 and whose height matches the outline from -1
            // to -5, and a second hatch beside the source one.
            Assert.True(h.Run("PSM_GEOL"));
            List<Entity> ents = Ents(h);
            Assert.Contains(ents.OfType<DBText>(), t => t.TextString == "2 Песок");
            Assert.Contains(ents.OfType<DBText>(), t => t.TextString == "1:100.5" && t.Layer == "0");
            Polyline cell = Assert.Single(ents.OfType<Polyline>(), p => p.GetPoint2dAt(1).X == 10);
            Assert.Equal(-1, cell.GetPoint2dAt(0).Y, 6);
            Assert.Equal(-5, cell.GetPoint2dAt(2).Y, 6);
            Assert.Equal(2, ents.OfType<Hatch>().Count());
        }

        /// <summary>
        /// The design routes of the session: one route of the network type along the polyline
        /// handle, with one pipe of the given diameter and a visible end well.
        /// </summary>
        static Trassa Route(string handle, string type, double x2, int dia)
        {
            // The axis chain runs from (0,0) to (x2,0), and setting its ID to the handle ties the
            // route to that polyline in the drawing.
            piket axe = new piket(0, 0);
            axe.Add(new piket(x2, 0));
            axe.ID = handle;
            Trassa tr = new Trassa(0, 0, axe);
            tr.TypeComm = type;
            tr.Trubs.Clear(); // the route's own pipe gives way to the test's
            piket plan = new piket(0, 0);
            plan.Add(new piket(x2, 0));
            piket prof = new piket(0, 0);
            prof.Add(new piket(x2, 0));
            // The pipe's profile segment points back to its plan segment; both run from 0 to x2.
            prof.PlanSegment = plan;
            Communic c = new Communic(prof, type);
            c.Dia_project = dia;
            // RColVis set to true and a new dtColRight give the pipe a right-hand well record that
            // the well commands can fill.
            c.RColVis = true;
            c.dtColRight = new DataColdec();
            c.MyTrassa = tr;
            tr.Trubs.Add(c);
            Trasses trs = new Trasses();
            trs.Add(tr);
            // The session's route collection is replaced outright, so a test that needs the
            // earlier one back must save it first.
            psm_Vars.PrTrasses = trs;
            return tr;
        }

        /// <summary>
        /// The polyline (1,1)-(3,1) is 2 long. Answered with 3.65, the single-pipe route is
        /// stretched to 3.65 and its first vertex stays at (1,1).
        /// </summary>
        [Fact]
        public void SetLen_ScalesOnePipeRouteFromNode()
        {
            Host h = Start();
            string axis = Add(h, Pl(1, 1, 3, 1));
            Route(axis, "Водопровод", 2, 100);
            Assert.True(h.Run("PSM_SET_LEN", "3.65", "0"));
            Polyline pl = Assert.Single(Ents(h).OfType<Polyline>());
            Assert.Equal(3.65, pl.Length, 6);
            Assert.Equal(new Point2d(1, 1), pl.GetPoint2dAt(0));
        }

        /// <summary>
        /// With PrTrasses null the command must still succeed and leave the 2-long polyline as
        /// drawn. The loaded routes are put back in finally because the collection is process-wide.
        /// </summary>
        [Fact]
        public void SetLen_WithoutRoutesLeavesDrawing()
        {
            Host h = Start();
            Add(h, Pl(1, 1, 3, 1));
            Trasses loaded = psm_Vars.PrTrasses;
            psm_Vars.PrTrasses = null;
            try
            {
                Assert.True(h.Run("PSM_SET_LEN", "3.65", "0"));
            }
            finally { psm_Vars.PrTrasses = loaded; }
            Assert.Equal(2, Assert.Single(Ents(h).OfType<Polyline>()).Length, 6);
        }

        /// <summary>
        /// Handle 0 matches no polyline here. A route of type Дождевая канализация with diameter
        /// 1000 gets a circle of radius 1 and colour 1 at its end (10,0), and the pipe's right well
        /// type becomes ДКСУ-6.
        /// </summary>
        [Fact]
        public void VdsSetDiaCol_MarksLargeEndWell()
        {
            Host h = Start();
            Trassa tr = Route("0", "Дождевая канализация", 10, 1000);
            Assert.True(h.Run("PSM_TRS_VDS_SET_DIA_COL"));
            Circle c = Assert.Single(Ents(h).OfType<Circle>());
            Assert.Equal(1, c.Radius, 6);
            Assert.Equal(1, c.ColorIndex);
            Assert.Equal(new Point3d(10, 0, 0), c.Center);
            Assert.Equal("ДКСУ-6", tr.Trubs[0].dtColRight.typeCol_);
        }

        /// <summary>
        /// A second pipe from 10 to 20 is appended to the route along the polyline
        /// (0,0)-(10,0)-(20,0). The end well is then at (20,0), and the last pipe's well is the one
        /// that gets ДКСУ-6.
        /// </summary>
        [Fact]
        public void VdsSetDiaCol_MarksEndWellOfTwoPipeRun()
        {
            Host h = Start();
            Trassa tr = Route(Add(h, Pl(0, 0, 10, 0, 20, 0)), "Дождевая канализация", 10, 1000);
            piket plan = new piket(10, 0);
            plan.Add(new piket(20, 0));
            piket prof = new piket(10, 0);
            prof.Add(new piket(20, 0));
            prof.PlanSegment = plan;
            Communic last = new Communic(prof, tr.TypeComm);
            last.Dia_project = 1000;
            last.RColVis = true;
            last.dtColRight = new DataColdec();
            last.MyTrassa = tr;
            tr.Trubs.Add(last);
            bool msgStart = psm_Vars.MsgStart; // saving the route raises it
            try
            {
                Assert.True(h.Run("PSM_TRS_VDS_SET_DIA_COL"));
            }
            finally { psm_Vars.MsgStart = msgStart; }
            Assert.Contains(Ents(h).OfType<Circle>(), c => c.Center == new Point3d(20, 0, 0));
            Assert.Equal("ДКСУ-6", last.dtColRight.typeCol_);
        }

        /// <summary>
        /// A triangle polyline and a kernel triangle with the same vertices are linked through
        /// ID_trg, and the pickets lie on those three vertices.
        /// </summary>
        [Fact]
        public void Bgp_TagsTriangleWhoseVerticesArePickets()
        {
            Host h = Start();
            string trgH = Add(h, Pl(0, 0, 10, 0, 0, 10));
            piket trg = new piket(0, 0);
            trg.Add(new piket(10, 0));
            trg.Add(new piket(0, 10));
            trg.ID_trg = trgH;
            ((arrPikets)psm_Vars.Treangles).Clear();
            ((arrPikets)psm_Vars.Treangles).Add(trg);
            arrPikets piks = (arrPikets)psm_Vars.mggtPiketsAll;
            piks.Clear();
            foreach (double[] p in new[] { new double[] { 0, 0 }, new double[] { 10, 0 }, new double[] { 0, 10 } })
            {
                piket pk = new piket(p[0], p[1]);
                // Numbering by the count before each Add gives P0, P1 and P2.
                pk.ID = "P" + piks.Count;
                piks.Add(pk);
            }
            // The host initializes a plug-in once, on the thread that then runs the message loop;
            // here that is this test's thread, which pumps the messages below.
            new BackgroundProcess.Commands().Initialize();
            Assert.True(h.Run("PSMBGP"));
            // the pass runs on a worker thread that hands each result to the progress form
            DateTime end = DateTime.Now.AddSeconds(20);
            Polyline pl = null;
            // The polyline is read again on each pass, and Single also fails if a second polyline
            // appears. The loop stops once the polyline turns colour 6 or after 20 seconds.
            while (DateTime.Now < end && (pl == null || pl.ColorIndex != 6))
            {
                System.Windows.Forms.Application.DoEvents();
                System.Threading.Thread.Sleep(20);
                pl = Ents(h).OfType<Polyline>().Single();
            }
            Assert.Equal(6, pl.ColorIndex);
            // The tag is written into the polyline's XData, which must hold ЭЛ.ПОВ. and the picket
            // id P2.
            Assert.Contains(pl.XData.AsArray(), v => "ЭЛ.ПОВ.".Equals(v.Value));
            Assert.Contains(pl.XData.AsArray(), v => "P2".Equals(v.Value));
        }

        /// <summary>
        /// A copy of P3 with planned height 14 is the contact vertex shared by both triangles.
        /// After saving and loading, its corner must therefore read 5,5,14, not the 13 stored in
        /// P3's H1.
        /// </summary>
        [Fact]
        public void TrgSaveLoad_KeepsTrianglesAndContactPoint()
        {
            Host h = Start();
            arrPikets piks = (arrPikets)psm_Vars.mggtPiketsAll;
            piks.Clear();
            foreach (double[] p in new[] { new double[] { 0, 0, 10 }, new double[] { 10, 0, 11 }, new double[] { 10, 10, 12 }, new double[] { 5, 5, 13 } })
            {
                piket pk = new piket(p[0], p[1], new descrH(p[2], ""));
                pk.ID = "P" + piks.Count;
                piks.Add(pk);
            }
            piks[3].H2 = new descrH(14, "");
            piket contact = piks[3].Copy(true);
            contact.MasterH = 1; // the vertex takes the planned height H2
            arrPikets trgs = (arrPikets)psm_Vars.Treangles;
            trgs.Clear();
            trgs.Add(new piket().CreateTreang(piks[0], piks[1], contact));
            trgs.Add(new piket().CreateTreang(piks[2], contact, piks[1]));
            // the commands' fixed file C:\WORK\file.tpsm goes under the current folder here
            System.IO.Directory.CreateDirectory("C:/WORK");
            try
            {
                // The script holds only the two command names: save writes the triangles to the
                // fixed file and load reads them back.
                h.RunScript(new System.IO.StringReader("PSM_TRG_SAVE\nPSM_TRG_LOAD\n"));
                Assert.Equal(2, trgs.Count);
                // Each triangle's vertices must come back in the order they were passed to
                // CreateTreang.
                Assert.Equal(new[] { "0,0,10", "10,0,11", "5,5,14" }, Corners(trgs[0]));
                Assert.Equal(new[] { "10,10,12", "5,5,14", "10,0,11" }, Corners(trgs[1]));
            }
            finally { System.IO.File.Delete("C:\\WORK\\file.tpsm"); System.IO.Directory.Delete("C:", true); }
        }

        /// <summary>Each vertex of the chain as "x,y,h1".</summary>
        static string[] Corners(piket p)
        {
            // Walks the chain through GetBase until it reaches null. The cap of five stops a chain
            // that loops back, so the three-vertex assertions fail instead of hanging.
            List<string> l = new List<string>();
            for (int i = 0; p != null && i < 5; i++, p = p.GetBase())
                l.Add(p.x + "," + p.y + "," + p.H1.H.ToString(System.Globalization.CultureInfo.InvariantCulture));
            return l.ToArray();
        }

        /// <summary>
        /// A circle of radius 0.5 in the plane normal to X, swept along a 10-long line on X, must
        /// give exactly one Solid3d.
        /// </summary>
        [Fact]
        public void Sweep_AddsSolidAlongAxis()
        {
            Host h = Start();
            string profile = Add(h, new Circle(Point3d.Origin, Vector3d.XAxis, 0.5));
            string axis = Add(h, new Line(Point3d.Origin, new Point3d(10, 0, 0)));
            Assert.True(h.Run("PSM_SWEEP", profile, axis));
            Assert.Single(Ents(h).OfType<Solid3d>());
        }

        /// <summary>
        /// Three leaders on layer NUM read K1, K1 and K2. After the first is picked, both K1
        /// leaders turn colour 1 and K2 keeps 256, ByLayer.
        /// </summary>
        [Fact]
        public void ColDblMarker_ReddensRepeatedWellNumbers()
        {
            Host h = Start();
            List<string> ids = new List<string>();
            foreach (string n in new[] { "K1", "K1", "K2" })
            {
                MLeader ml = new MLeader();
                MText mt = new MText();
                mt.Contents = n;
                mt.Location = new Point3d(ids.Count * 10 + 5, 5, 0);
                ml.MText = mt;
                ml.AddLeaderLine(new Point3d(ids.Count * 10, 0, 0));
                ids.Add(Add(h, ml, "NUM"));
            }
            Assert.True(h.Run("PSM_COL_DBL_MARKER", ids[0]));
            List<MLeader> mls = Ents(h).OfType<MLeader>().ToList();
            Assert.Equal(new[] { 1, 1, 256 }, mls.Select(m => m.ColorIndex).ToArray());
        }

        /// <summary>
        /// Four squares with sides 2, 1, 3 and 2 have areas 4, 1, 9 and 4.
        /// </summary>
        [Fact]
        public void AreaSumColor_OneRowPerColour_Colour192ByItsLayer()
        {
            Host h = Start();
            int[] colours = { 1, 192, 1, 7 };
            double[] sides = { 2, 1, 3, 2 };
            for (int i = 0; i < 4; i++)
            {
                double x = 10 * i, d = sides[i];
                Polyline pl = Pl(x, 0, x + d, 0, x + d, d, x, d);
                pl.Closed = true;
                pl.ColorIndex = colours[i];
                Add(h, pl, "0");
            }
            // The sums are written as three-digit text, one row per colour: 13 as 013 and 5 as
            // 005.
            Assert.True(h.Run("PSM_AREA_SUM_COLOR", "0,-10"));
            // colour 1: 4 + 9; the layer's colour 7: 1 + 4
            Assert.Equal(new[] { "013", "005" }, Ents(h).OfType<DBText>().Select(t => t.TextString));
        }

        /// <summary>
        /// Eleven collinear vertices from x = 0 to 10 are weeded with 3. One polyline of colour 1
        /// must remain, with three to six vertices and both end vertices kept, and the original is
        /// erased.
        /// </summary>
        [Fact]
        public void Weed_ThinsPolylineAndErasesOriginal()
        {
            Host h = Start();
            string pl = Add(h, Pl(0, 0, 1, 0, 2, 0, 3, 0, 4, 0, 5, 0, 6, 0, 7, 0, 8, 0, 9, 0, 10, 0));
            Assert.True(h.Run("PSM_WEED", "3", pl));
            Polyline res = Assert.Single(Ents(h).OfType<Polyline>());
            Assert.Equal(1, res.ColorIndex);
            Assert.InRange(res.NumberOfVertices, 3, 6);
            Assert.Equal(new Point2d(0, 0), res.GetPoint2dAt(0));
            Assert.Equal(new Point2d(10, 0), res.GetPoint2dAt(res.NumberOfVertices - 1));
        }

        /// <summary>
        /// Block ZU holds a circle, and each reference sits on a layer named after a parcel.
        /// ZU_50_21_0010203_45 yields the text 50:21:0010203:45, the underscores after the prefix
        /// becoming colons. ZU_BAD yields an error text in colour 1.
        /// </summary>
        [Fact]
        public void KadastrNums_LabelsParcelBlocksFromLayerName()
        {
            Host h = Start();
            Database db = h.Database;
            ObjectId btrId;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                BlockTable bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForWrite);
                BlockTableRecord btr = new BlockTableRecord();
                btr.Name = "ZU";
                btrId = bt.Add(btr);
                tr.AddNewlyCreatedDBObject(btr, true);
                btr.AppendEntity(new Circle(Point3d.Origin, Vector3d.ZAxis, 1));
                tr.Commit();
            }
            Add(h, new BlockReference(new Point3d(5, 5, 0), btrId), "ZU_50_21_0010203_45");
            Add(h, new BlockReference(new Point3d(9, 9, 0), btrId), "ZU_BAD");
            Assert.True(h.Run("PSM_KADASTR_GET_NUMS"));
            List<DBText> texts = Ents(h).OfType<DBText>().ToList();
            // The failure message lists every text with its colour, so a wrong count shows what
            // was written.
            Assert.True(texts.Count == 2, string.Join("|", texts.Select(t => t.TextString + "/" + t.ColorIndex)));
            Assert.Contains(texts, t => t.TextString == "50:21:0010203:45" && t.ColorIndex != 1);
            Assert.Contains(texts, t => t.TextString.StartsWith("ZU_BAD[ERROR_KADASTR_NUM") && t.ColorIndex == 1);
        }

        /// <summary>
        /// The command draws its own rectangles: at least 1000 of them, all closed, with exactly
        /// one of colour 3.
        /// </summary>
        [Fact]
        public void TestRectIntersect_DrawsRectanglesAndMarksActive()
        {
            Host h = Start();
            Assert.True(h.Run("PSM_TEST_RECT_INTERSECT"));
            List<Polyline> pls = Ents(h).OfType<Polyline>().ToList();
            Assert.True(pls.Count >= 1000);
            Assert.Single(pls.Where(p => p.ColorIndex == 3));
            Assert.All(pls, p => Assert.True(p.Closed));
        }

        /// <summary>
        /// On an empty drawing the command succeeds and adds nothing.
        /// </summary>
        [Fact]
        public void Ovs_EmptyDrawingEndsWithoutMarks()
        {
            Host h = Start();
            Assert.True(h.Run("PSM_OVS"));
            Assert.Empty(Ents(h));
        }

        /// <summary>
        /// The command extends the TRUSTEDPATHS system variable; the test reads it back from the
        /// application and checks for both folders.
        /// </summary>
        [Fact]
        public void TrustedPathsHide_AddsProgramFolders()
        {
            Host h = Start();
            Assert.True(h.Run("PSM_SET_TRUSTEDPATHS_HIDE"));
            string paths = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("TRUSTEDPATHS").ToString();
            Assert.Contains(@"\AC_LOADER", paths);
            Assert.Contains(@"\MLOCAL\AC", paths);
        }
    }
}
