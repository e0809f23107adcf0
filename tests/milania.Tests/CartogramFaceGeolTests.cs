/*
 * Drives the earthwork cartogram, the volume pass, the face colouring pass and the joining of
 * borehole head texts through the host by command name, then reads the drawing back. Each test
 * builds its drawing with the shared helpers and answers the command's prompts as strings. The
 * surface commands also need a ground surface in psm_Vars.Treangles and a planned one in
 * psm_Vars.RedTreangles. Both collections are process-wide, so each test clears them in a finally
 * block whatever the command does. The colouring test waits on a worker-thread pass by pumping
 * window messages until its progress form closes.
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
    /// The earthwork cartogram on the resource drawing's blocks, the face colouring pass and the
    /// borehole head texts, run as the host runs them.
    /// </summary>
    [Collection("host")]
    public class CartogramFaceGeolTests
    {
        /// <summary>A loaded surface, as the panel keeps it: one triangle over the whole site, of height h at x = 0
        /// changing by dh a metre eastward.</summary>
        static void Surface(arrPikets trgs, double h, double dh = 0)
        {
            // Clearing first leaves exactly one triangle in the collection, so no surface from an
            // earlier test mixes in.
            trgs.Clear();
            // The other two vertices are chained onto this piket. The two vertices at x = -100
            // share a height, so height changes only with x, as h + x*dh. The triangle covers
            // every point with x, y >= -100 and x + y <= 100, which holds for both contours used
            // here; their largest x + y are 55 at (30,25) and 80 at (40,40).
            piket trg = new piket(-100, -100, new descrH(h - 100 * dh, ""));
            trg.Add(new piket(200, -100, new descrH(h + 200 * dh, "")));
            trg.Add(new piket(-100, 200, new descrH(h - 100 * dh, "")));
            trgs.Add(trg);
        }

        /// <summary>
        /// Ground at 100 and plan at 100.5 give a fill of 0.5 everywhere. The shoelace sum over the
        /// contour's five vertices is (750 + 800 + 250) / 2 = 900, so the four clipped cells of
        /// colour 5 must add up to exactly the contour.
        /// </summary>
        [Fact]
        public void Cart_DrawsCellsClippedToContourWithLevelBlocks()
        {
            Host h = Start();
            Polyline contour = Pl(0, 0, 30, 0, 30, 25, 10, 35, 0, 25);
            contour.Closed = true;
            string c = Add(h, contour);
            Surface((arrPikets)psm_Vars.Treangles, 100);
            Surface((arrPikets)psm_Vars.RedTreangles, 100.5);
            try
            {
                Assert.True(h.Run("PSM_CART", c, "0,0", "0,10"));
            }
            finally
            {
                ((arrPikets)psm_Vars.Treangles).Clear();
                ((arrPikets)psm_Vars.RedTreangles).Clear();
            }
            List<Entity> ents = Ents(h);
            List<Polyline> cells = ents.OfType<Polyline>().Where(p => p.ColorIndex == 5).ToList();
            Assert.Equal(4, cells.Count);
            Assert.Equal(900, cells.Sum(p => p.Area), 6);
            List<BlockReference> marks = ents.OfType<BlockReference>().ToList();
            Assert.NotEmpty(marks);
            Assert.All(marks, b => Assert.Equal(3, b.AttributeCollection.Count));
            // The block at the contour corner (30,0) carries plan, ground and difference in that
            // order: 100,50, 100,00 and +0,50, each with a comma decimal separator and the
            // difference with an explicit sign.
            BlockReference corner = Assert.Single(marks, b => b.Position == new Point3d(30, 0, 0));
            using (Transaction tr = h.Database.TransactionManager.StartTransaction())
            {
                // Attribute references are reached only through their ids, so they are opened in a
                // transaction to read their text.
                List<string> texts = corner.AttributeCollection.Cast<ObjectId>()
                    .Select(id => ((AttributeReference)tr.GetObject(id, OpenMode.ForRead)).TextString).ToList();
                Assert.Equal(new[] { "100,50", "100,00", "+0,50" }, texts);
                tr.Commit();
            }
            Assert.Contains(ents.OfType<DBText>(), t => t.TextString == "200");
            Assert.Single(ents.OfType<Table>());
        }

        /// <summary>
        /// An L of three 20 m cells on ground at 100 m, planned at 99 m at x = 0 falling 1 m per 20 m eastward, so
        /// cut is 1, 2 and 3 m at x = 0, 20 and 40. A cell's volume is the mean cut of its corners times its area:
        /// (1+1+2+2)/4*400 = 600 for the two western cells, (2+2+3+3)/4*400 = 1000 for the cell at the inner corner.
        /// </summary>
        [Fact]
        public void Pzm_LShapedContour_EachCellAveragesItsCornersOnce()
        {
            Host h = Start();
            Polyline contour = Pl(0, 0, 40, 0, 40, 20, 20, 20, 20, 40, 0, 40);
            contour.Closed = true;
            string c = Add(h, contour);
            Surface((arrPikets)psm_Vars.Treangles, 100);
            // With dh = -0.05 the triangle's vertex heights are 99 + 5 = 104 at x = -100 and 99 -
            // 10 = 89 at x = 200.
            Surface((arrPikets)psm_Vars.RedTreangles, 99, -0.05);
            try
            {
                Assert.True(h.Run("PSM_PZM", c, "0,0", "0,10"));
            }
            finally
            {
                ((arrPikets)psm_Vars.Treangles).Clear();
                ((arrPikets)psm_Vars.RedTreangles).Clear();
            }
            // Cut volumes are the texts with a leading minus; all other texts are dropped, and the
            // expected order is the order in which the drawing returns them.
            List<string> volumes = Ents(h).OfType<DBText>().Select(t => t.TextString).Where(t => t.StartsWith("-")).ToList();
            Assert.Equal(new[] { "-600", "-600", "-1000" }, volumes);
        }

        /// <summary>
        /// Two triangular faces, each with its fourth corner repeating the third, lie at heights 10
        /// and 20 and are picked in one answer separated by a space.
        /// </summary>
        [Fact]
        public void FSetColors_RecoloursPickedFacesAndClosesForm()
        {
            Host h = Start();
            string low = Add(h, new Face(new Point3d(0, 0, 10), new Point3d(10, 0, 10), new Point3d(0, 10, 10), new Point3d(0, 10, 10), true, true, true, true));
            string high = Add(h, new Face(new Point3d(10, 0, 20), new Point3d(10, 10, 20), new Point3d(0, 10, 20), new Point3d(0, 10, 20), true, true, true, true));
            Assert.True(h.Run("psmFSetColors", low + " " + high));
            // the pass runs on a worker thread that hands each face to the progress form
            DateTime end = DateTime.Now.AddSeconds(20);
            // The loop gives the pass up to 20 seconds and pumps window messages so the form can
            // take each face and close; the assertion after it fails if the form is still visible
            // at the deadline.
            Func<bool> formOpen = () => System.Windows.Forms.Application.OpenForms.OfType<FrmProc>().Any(f => f.Visible);
            while (DateTime.Now < end && formOpen())
            {
                System.Windows.Forms.Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
            Assert.False(formOpen());
            List<Face> faces = Ents(h).OfType<Face>().ToList();
            // The face at height 10 ends with colour 11 and the face at 20 with colour 21, listed
            // in the order the drawing returns them.
            Assert.Equal(new[] { 11, 21 }, faces.Select(f => f.ColorIndex).ToArray());
        }

        /// <summary>
        /// Builds an MText of height 0.5 at (x, y) that is not yet in the drawing; callers pass it
        /// to Add.
        /// </summary>
        static MText MTxt(string s, double x, double y)
        {
            MText t = new MText();
            t.Contents = s;
            t.TextHeight = 0.5;
            t.Location = new Point3d(x, y, 0);
            return t;
        }

        /// <summary>
        /// Two boreholes 20 m apart each get an axis and a head height text, a number MText above
        /// the head, and a hatched soil outline labelled with a number and a soil name.
        /// PSM_GEOL_UST is answered with each head text and its number, and PSM_GEOL must then draw
        /// columns from the joined heads.
        /// </summary>
        [Fact]
        public void GeolUst_JoinsHeadTextsThatGeolDrawsAsColumns()
        {
            Host h = Start();
            using (Transaction tr = h.Database.TransactionManager.StartTransaction())
            {
                // The axes and head texts go on _PSM_LINE, so that layer is added to the layer
                // table first.
                LayerTable lt = (LayerTable)tr.GetObject(h.Database.LayerTableId, OpenMode.ForWrite);
                LayerTableRecord ltr = new LayerTableRecord();
                ltr.Name = "_PSM_LINE";
                lt.Add(ltr);
                tr.AddNewlyCreatedDBObject(ltr, true);
                tr.Commit();
            }
            List<string> picks = new List<string>();
            string[] heads = { "100.5", "98.25" };
            for (int i = 0; i < 2; i++)
            {
                double x = 20 * i;
                Line axis = new Line(new Point3d(x, 0, 0), new Point3d(x, -10, 0));
                axis.Layer = "_PSM_LINE";
                Add(h, axis);
                picks.Add(Add(h, Txt(heads[i], x, 0, "_PSM_LINE")));
                picks.Add(Add(h, MTxt((i + 1).ToString(), x + 0.5, 2)));
                Polyline outline = Pl(x - 2, -1, x + 2, -1, x + 2, -5, x - 2, -5);
                outline.Closed = true;
                Add(h, outline);
                Hatch soil = new Hatch();
                soil.SetHatchPattern(HatchPatternType.PreDefined, "ANSI31");
                Add(h, soil);
                using (Transaction tr = h.Database.TransactionManager.StartTransaction())
                {
                    // The hatch is added to the drawing first; its boundary is then appended in a
                    // later transaction that opens it for write and takes the outline by its
                    // ObjectId.
                    Hatch w = (Hatch)tr.GetObject(soil.ObjectId, OpenMode.ForWrite);
                    w.AppendLoop(HatchLoopTypes.External, new ObjectIdCollection(new[] { outline.ObjectId }));
                    tr.Commit();
                }
                Add(h, MTxt("3", x + 0.5, -2));
                Add(h, Txt("Песок", x - 1, -4, "0"));
            }
            Assert.True(h.Run("PSM_GEOL_UST", picks.ToArray()));
            Assert.True(h.Run("PSM_GEOL"));
            // Layer 0 holds the joined titles and also the two soil names added above, so the
            // checks look for given strings rather than count every text.
            List<string> titles = Ents(h).OfType<DBText>().Where(t => t.Layer == "0").Select(t => t.TextString).ToList();
            Assert.Contains("1:100.5", titles);
            Assert.Contains("2:98.25", titles);
            Assert.Equal(2, titles.Count(t => t == "3 Песок"));
        }
    }
}
