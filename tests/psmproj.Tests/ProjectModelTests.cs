/*
 * Tests the project model with plain objects and temporary folders. It covers the project register
 * kept per folder, the material specification summed over routes, local positions, loading of
 * published route cells, and the water node scheme with its joint spool. Each register test gets a
 * fresh folder so entries from other tests never mix in. The node test sets the static route list
 * and node list before calling Shema.Calc.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_Kernel;
using psm_proj;
using psm_u_data;
using Xunit;

namespace psmproj.Tests
{
    public class ProjectModelTests
    {
        static string NewFolder()
        {
            // A GUID name keeps each test's folder apart.
            string dir = Path.Combine(Path.GetTempPath(), "proj_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        [Fact]
        public void Register_keeps_one_entry_per_project_name()
        {
            string dir = NewFolder();
            var mng = new ProjMng();
            var first = new HeaderProj("Кольцевая магистраль", new DateTime(2021, 1, 22));
            // Each UpdateListProj call writes into the register main.PREG of the folder and
            // returns true; the third call reuses the first name with a later date.
            Assert.True(mng.UpdateListProj(dir, first));
            Assert.True(mng.UpdateListProj(dir, new HeaderProj("Квартал 7", new DateTime(2021, 2, 1))));
            Assert.True(mng.UpdateListProj(dir, new HeaderProj("Кольцевая магистраль", new DateTime(2021, 3, 5))));

            string preg = dir + "\\main.PREG";
            // Order follows first registration, and the repeated name appears once.
            Assert.Equal(new[] { "Кольцевая магистраль", "Квартал 7" }, mng.ProjectListName(preg));
            // an existing name only takes the new date and keeps its id
            HeaderProj kept = mng.load(preg)[0];
            Assert.Equal(first.id, kept.id);
            Assert.Equal(new DateTime(2021, 3, 5), kept.DateEdit);
        }

        [Fact]
        public void Register_of_another_type_or_unreadable_reads_as_empty()
        {
            string dir = NewFolder();
            var mng = new ProjMng();
            string foreign = Path.Combine(dir, "foreign.PREG");
            // A well-formed BinaryFormatter file holding a list of Version, not project headers,
            // must load as empty rather than throw.
            using (var fs = File.Create(foreign))
                new BinaryFormatter().Serialize(fs, new List<Version> { new Version(1, 0) });
            Assert.Empty(mng.load(foreign));

            string broken = Path.Combine(dir, "broken.PREG");
            // Plain text that the formatter cannot read gives an empty name list too.
            File.WriteAllText(broken, "не реестр");
            Assert.Empty(mng.ProjectListName(broken));
        }

        /// <summary>
        /// The axis runs along y = 0 from x1 to x2, so the pipe is x2 - x1 long.
        /// </summary>
        static Communic Pipe(string mater, string dia, double x1, double x2)
        {
            var axe = new piket(x1, 0);
            axe.Add(new piket(x2, 0));
            return new Communic(axe, "") { Mater = mater, Presentation_Dia = dia };
        }

        [Fact]
        public void Specification_sums_length_per_material_and_diameter()
        {
            var r1 = new Trassa(0, 0, new piket(0, 0));
            r1.Trubs.Add(Pipe("ПЭ100", "Ø110", 0, 12.5));
            r1.Trubs.Add(Pipe("Сталь", "Ø57", 12.5, 15.5));
            var r2 = new Trassa(0, 0, new piket(0, 0));
            // Lower case and a leading space: this pipe still merges with r1's first one, so ПЭ100
            // Ø110 sums 12.5 + 7.5 = 20 and Сталь Ø57 is 15.5 - 12.5 = 3.
            r2.Trubs.Add(Pipe(" пэ100", "Ø110", 0, 7.5));
            var bim = new BIM_Model(new List<Trassa> { r1, r2 });

            int pos = 1;
            // pos is the next free position number: it starts at 1, and two new rows leave it at
            // 3.
            bim.Add_Materials(1, ref pos);

            // one row per material and diameter, case and outer spaces aside, numbered by first appearance
            Assert.Equal(3, pos);
            Assert.Equal(new[] { "ПЭ100\tØ110", "Сталь\tØ57" }, bim.specif.ConvertAll(m => m.name));
            Assert.Equal(new[] { 1, 2 }, bim.specif.ConvertAll(m => m.NumPos));
            Assert.Equal(20, bim.specif[0].Count, 6);
            Assert.Equal(3, bim.specif[1].Count, 6);
        }

        [Fact]
        public void Local_positions_share_one_number_per_material()
        {
            var bim = new BIM_Model();
            int pos = 1;
            bim.Add_Local_Material("ПЭ100 Ø110", ref pos, 0, "К1");
            bim.Add_Local_Material("Сталь Ø57", ref pos, 12.5, "К1");
            // A material already listed gets its earlier position 1 back without advancing pos, so
            // pos ends at 3 after two distinct materials.
            bim.Add_Local_Material("ПЭ100 Ø110", ref pos, 40, "К2");

            Assert.Equal(3, pos);
            Assert.Equal(1, InfoMaterials.Get_Position_Profil_Specif_Mater(bim.local, "ПЭ100 Ø110", 40, "К2"));
            Assert.Equal(2, InfoMaterials.GetPosByName(bim.local, "Сталь Ø57"));
            // Сталь Ø57 was added only with 12.5 and К1, so the lookup with 40 and К2 returns -1.
            Assert.Equal(-1, InfoMaterials.Get_Position_Profil_Specif_Mater(bim.local, "Сталь Ø57", 40, "К2"));
        }

        [Fact]
        public void Published_cells_are_read_back_through_TRS_FUNC()
        {
            string root = NewFolder();
            // a published solution: route XML packed as Trasses.To_ZIP packs it
            string xml = "<?xml version=\"1.0\"?><ArrayOfTrassa><Trassa><GrName>Сеть К1</GrName></Trassa></ArrayOfTrassa>";
            Directory.CreateDirectory(Path.Combine(root, "cell7"));
            File.WriteAllText(Path.Combine(root, "cell7", "PROJ.PSLN"),
                xml.GZipCompress(CompressionMode.Compress, Encoding.GetEncoding(1251)));
            // a cell that is no packed route XML is skipped
            Directory.CreateDirectory(Path.Combine(root, "cell8"));
            File.WriteAllText(Path.Combine(root, "cell8", "PROJ.PSLN"), "<Trasses/>");

            var h = new HeaderProj("Заказ 1", DateTime.Now);
            // Both cell folders hold a PROJ.PSLN file and are counted, but loadSolutions keeps
            // only the cell whose file unpacks into routes.
            Assert.Equal(2, h.GetCountProjCells(root));
            var proj = new Proj(root);
            proj.loadSolutions(h);

            ProjCell cell = Assert.Single(proj.cells);
            Assert.EndsWith("PROJ.PSLN", cell.id);
            Assert.Contains("cell7", cell.id);
            var route = Assert.IsType<Trassa>(Assert.Single(cell.PrSolutions()));
            Assert.Equal("Сеть К1", route.GrName);
        }

        // a water route of two pipes running straight from (0,10) down to (20,-10)
        static Trassa WaterRoute()
        {
            var tr = new Trassa(0, 0, new piket(0, 0)) { TypeComm = "Водопровод" };
            for (int x = 0; x < 20; x += 10)
            {
                // For x = 0 and 10 the pipes run (0,10) to (10,0) and (10,0) to (20,-10), both on
                // the line x + y = 10.
                var c = new Communic(new piket(x, 10 - x), "") { MyTrassa = tr };
                c.AXE.PlanSegment = new piket(x, 10 - x);
                c.AXE.PlanSegment.Add(new piket(x + 10, -x));
                tr.Trubs.Add(c);
            }
            psm_Vars.PrTrasses = new Trasses { tr };
            // nodes is static; it is cleared so that the node list checked below comes from this
            // route's Calc.
            Shema.nodes = null;
            Shema.Calc();
            return tr;
        }

        [Fact]
        public void Water_nodes_hold_their_pipes_and_a_straight_joint_gets_a_spool_along_the_line()
        {
            Trassa tr = WaterRoute();
            // Three nodes: each pipe's open end has one pipe, and the shared point (10,0) holds
            // both.
            Assert.Equal(new[] { 1, 2, 1 }, Shema.nodes.ConvertAll(n => n.Conns.Count));
            Assert.Same(tr.Trubs[1], Shema.nodes[2].Conns[0]);

            psmNode joint = Shema.nodes[1];
            Shema.clacNode(joint);
            // the spool's ends lie on the pipes' line x + y = 10
            foreach (piket p in joint.StartElem.ElemImage.drawPnt)
                Assert.Equal(10, p.x + p.y, 6);
        }
    }
}
