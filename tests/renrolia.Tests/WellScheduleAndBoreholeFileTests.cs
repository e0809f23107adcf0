/*
 * Runs the renrolia sewer and storm well schedules, the typical 3D well blocks, the sheet export
 * and the borehole file export against drawings written in the host's text format. Each test makes
 * a new temporary folder with a configuration file and the drawing, creates an application domain
 * using that configuration, and drives a Session inside it through a cross-domain proxy. The
 * commands use folders named by the configuration, so their files land in the test's own folder.
 * The domain is unloaded in finally, and saved or exported drawings are then read back with a new
 * Database.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using CadHost;
using Xunit;

// the commands of both test classes fill the one clipboard of the display: the classes take turns
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace renrolia.Tests
{
    /// <summary>The sewer well schedule and the borehole sheet files. The commands write into the folders that the
    /// configuration file names (the runner's cadrun.exe.config): each test runs them in an application domain
    /// of its own whose configuration file points the folders at a new one.</summary>
    public class WellScheduleAndBoreholeFileTests
    {
        /// <summary>Runs in the test's domain: opens the drawing (the host's text format) and runs a command.</summary>
        public class Session : MarshalByRefObject
        {
            /// <summary>
            /// The host lives inside the test's domain; it is set by Open, which must come before
            /// Run or Save.
            /// </summary>
            Host host;

            public void Open(string path)
            {
                // The base directory is the test output folder, which the new domain shares as its
                // ApplicationBase.
                host = new Host(AppDomain.CurrentDomain.BaseDirectory);
                host.Load("renrolia");
                host.Open(path);
            }

            /// <summary>Runs the command, closing the message box it may end with; the host's report when it fails.</summary>
            public string Run(string command, params string[] answers)
            {
                // The host's console output is captured, and the old writer is restored in
                // finally.
                var log = new StringWriter();
                var console = Console.Out;
                Console.SetOut(log);
                try
                {
                    // The timer closes every open form each 200 ms, so a message box at the end of
                    // a command does not block the call.
                    using (var t = new Timer { Interval = 200 })
                    {
                        t.Tick += (s, e) => { foreach (var f in Application.OpenForms.Cast<Form>().ToList()) f.Close(); };
                        t.Start();
                        // Null means success, so the tests assert Null and show the host's report
                        // when a command fails; the answers go to host.Run with the command.
                        return host.Run(command, answers) ? null : log.ToString();
                    }
                }
                finally { Console.SetOut(console); }
            }

            /// <summary>
            /// Read inside the test's domain, where the commands ran.
            /// </summary>
            public string Clipboard() => System.Windows.Forms.Clipboard.GetText();

            public void Save(string path) => host.Save(path);
        }

        /// <summary>A session in a new domain whose REVIT, BODY_3D and WORK folders are the new folder dir, with the drawing opened.</summary>
        static Session Start(string drawing, out string dir, out AppDomain domain)
        {
            // A random name gives each test a folder of its own under the temp directory.
            dir = Path.Combine(Path.GetTempPath(), "renrolia.Tests", Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            string config = Path.Combine(dir, "test.config");
            // All three configured folders point at the same new folder, so templates placed there
            // and files the commands write meet in one place.
            File.WriteAllText(config, "<configuration><appSettings>" +
                $"<add key=\"renrolia.REVIT\" value=\"{dir}\"/><add key=\"renrolia.BODY_3D\" value=\"{dir}\"/>" +
                $"<add key=\"renrolia.WORK\" value=\"{dir}\"/></appSettings></configuration>");
            // The first line is the host's text-format header; the object lines follow it.
            File.WriteAllText(Path.Combine(dir, "drawing.dwg"), "CADHOST DRAWING 1\n" + drawing);
            // The same ApplicationBase lets the test and plug-in assemblies load in the new
            // domain; only the configuration file differs.
            var setup = new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = config };
            domain = AppDomain.CreateDomain(dir, null, setup);
            // Session derives from MarshalByRefObject, so this is a proxy, and every call on it
            // runs in the new domain.
            var session = (Session)domain.CreateInstanceAndUnwrap(typeof(Session).Assembly.FullName, typeof(Session).FullName);
            session.Open(Path.Combine(dir, "drawing.dwg"));
            return session;
        }

        /// <summary>
        /// h is the object's handle; pipes lists the handles of its pipes as references such as
        /// "#30".
        /// </summary>
        static string Well(int h, string name, double x, double y, string pipes) =>
            $"object {h} Autodesk.Civil.DatabaseServices.Structure\n ownerId #8\n networkName \"К1\"\n name \"{name}\"\n" +
            $" position ({x} {y} 100)\n diameterOrWidth 1.5\n pipes [{pipes}]\n";

        /// <summary>
        /// Every pipe has inner diameter 0.3, which is a radius of 0.15.
        /// </summary>
        static string Pipe(int h, string a, string b) =>
            $"object {h} Autodesk.Civil.DatabaseServices.Pipe\n ownerId #8\n networkName \"К1\"\n startPoint ({a})\n endPoint ({b})\n innerDiameterOrWidth 0.3\n";

        /// <summary>Three sewer wells of the network К1 on two pipes, the surface 40 over them and a text by the first.</summary>
        static readonly string Sewer =
            Well(20, "К-1", 0, 0, "#30") + Well(21, "К-2", 30, 0, "#30 #31") + Well(22, "К-3", 30, 40, "#31") +
            Pipe(30, "0 0 98.5", "30 0 98.2") + Pipe(31, "30 0 98.2", "30 40 97.9") +
            "object 40 Autodesk.Civil.DatabaseServices.TinSurface\n ownerId #8\n points [(0 0 101) (30 0 100.8) (30 40 100.5)]\n" +
            "object 50 DBText\n ownerId #8\n position (1 1 0)\n textString \"К-1\"\n";

        [Fact]
        public void Sewer_schedule_lists_every_well_with_its_type_from_the_surface_at_the_well()
        {
            var session = Start(Sewer, out string dir, out var domain);
            try
            {
                // no cover blocks: the sewer mode takes the depth from the surface at each well
                Assert.Null(session.Run("PSM_CIVIL_KAN_COL_TYPE", "40"));
                // The answer 40 is the surface's handle. The surface points lie at the wells, so
                // the ground levels are 101, 100.8 and 100.5; К-1 is listed as К-001, and 101.0
                // formats as "101.00".
                string[] rows = session.Clipboard().Split('\n');
                // each row with its type and, under "отм зем.", the surface level at the well
                foreach (var (well, ground) in new[] { ("К-001", 101.0), ("К-002", 100.8), ("К-003", 100.5) })
                    Assert.Single(rows, r => r.StartsWith("К1\t" + well + "\t||\tВГ-15\t") && r.Split('\t')[40] == string.Format("{0:000.00}", ground));
                // One line per well is written to positions_test_01.txt in the configured folder.
                string[] positions = File.ReadAllLines(Path.Combine(dir, "positions_test_01.txt"));
                Assert.Equal(3, positions.Length);
            }
            finally { AppDomain.Unload(domain); }
        }

        [Fact]
        public void Sewer_schedule_run_twice_in_one_drawing_gives_the_same_network_totals()
        {
            var session = Start(Sewer, out _, out var domain);
            try
            {
                // Run twice in the same session and drawing: the second clipboard must equal the
                // first, so nothing left from the first run may change the totals.
                Assert.Null(session.Run("PSM_CIVIL_KAN_COL_TYPE", "40"));
                string first = session.Clipboard();
                // The К1 totals block, with one type per line followed by its count.
                Assert.Contains("К1\t\nиндивид.\t0\nКЛ-20\t0\nВГ-20\t3\nВД-8\t0\n", first);
                Assert.Null(session.Run("PSM_CIVIL_KAN_COL_TYPE", "40"));
                Assert.Equal(first, session.Clipboard());
            }
            finally { AppDomain.Unload(domain); }
        }

        [Fact]
        public void Sewer_well_deep_enough_for_the_chamber_is_KL_15_by_its_depth_with_nothing_cut_off()
        {
            var session = Start(Well(20, "К-1", 0, 0, "#30") + Pipe(30, "0 0 98.5", "30 0 98.2") +
                "object 40 Autodesk.Civil.DatabaseServices.TinSurface\n ownerId #8\n points [(0 0 102)]\n", out _, out var domain);
            try
            {
                // the tray 3.65 m under the surface: the working chamber fits under the neck
                Assert.Null(session.Run("PSM_CIVIL_KAN_COL_TYPE", "40"));
                // Only the row of К-001 is taken; its type is the field after the "||" marker.
                string row = session.Clipboard().Split('\n').Single(r => r.StartsWith("К1\tК-001\t"));
                Assert.StartsWith("К1\tК-001\t||\tКЛ-15\t", row);
                // "ЗВ, мм", the part of the well cut off
                Assert.EndsWith("\t00000", row);
            }
            finally { AppDomain.Unload(domain); }
        }

        /// <summary>A storm well К-1 on one pipe (tray 98.35) with its cover block on the covers' layer: the hatch
        /// (colour 82) under the surface 101, the grate (colour 5) under the surface 102.</summary>
        static readonly string Storm =
            Well(20, "К-1", 0, 0, "#30") + Pipe(30, "0 0 98.5", "30 0 98.2") +
            "object 40 Autodesk.Civil.DatabaseServices.TinSurface\n ownerId #8\n points [(0 0 101) (2 0 102)]\n" +
            "object 50 DBText\n ownerId #8\n position (1 1 0)\n textString \"К-1\"\n" +
            "object 60 BlockTableRecord\n ownerId #1\n name \"COVER\"\n" +
            "object 61 Circle\n ownerId #60\n center (0 0 0)\n radius 0.3\n color {ColorMethod=ByAci index=82}\n" +
            "object 62 Circle\n ownerId #60\n center (2 0 0)\n radius 0.3\n color {ColorMethod=ByAci index=5}\n" +
            "object 70 BlockReference\n ownerId #8\n layer \"_psm_colodec_vds_type_02\"\n position (0 0 0)\n blockTableRecord #60\n";

        [Fact]
        public void Storm_well_KL_20_exports_the_chamber_bottom_from_the_tray_raised_by_the_pipe_radius()
        {
            // The answers match the handles of the surface (40) and the text (50), with the first
            // answer left empty.
            var session = Start(Storm, out string dir, out var domain);
            try
            {
                // no template cover: the covers of the layer; the grate 3.65 m over the tray makes it КЛ-20
                Assert.Null(session.Run("PSM_CIVIL_VDS_COL_TYPE", "", "40", "50"));
                // The positions file is read in code page 1251 and must hold exactly one line, for
                // the well К-1.
                string[] row = Assert.Single(File.ReadAllLines(Path.Combine(dir, "positions_test_02.txt"), System.Text.Encoding.GetEncoding(1251))).Split('\t');
                // Field 2 is the type, since the grate's surface 102 lies 102 - 98.35 = 3.65 m
                // over the tray. Field 10 is 98.35 - 0.54 + 0.15 = 97.96 m, written in millimetres
                // as 97960.
                Assert.Equal("КЛ-20", row[2]);
                // tray 98.35 - 0.54 + radius 0.15
                Assert.Equal("97960", row[10]);
            }
            finally { AppDomain.Unload(domain); }
        }

        [Fact]
        public void Typical_well_blocks_placed_twice_keep_one_copy_of_the_template_turned_as_the_2D_block()
        {
            // Well К-5 stands at (10,20) with no pipes, and each run of PSM_CIVIL_COL_3D is
            // answered "Да".
            var session = Start(Well(20, "К-5", 10, 20, ""), out string dir, out var domain);
            try
            {
                // ROTATE_2D.DWG holds the 2D block _ИКП_К_005 and one reference to it turned 0.5,
                // the rotation the 3D references must take.
                File.WriteAllText(Path.Combine(dir, "ROTATE_2D.DWG"), "CADHOST DRAWING 1\n" +
                    "object 30 BlockTableRecord\n ownerId #1\n name \"_ИКП_К_005\"\n" +
                    "object 40 BlockReference\n ownerId #8\n rotation 0.5\n blockTableRecord #30\n");
                Directory.CreateDirectory(Path.Combine(dir, "КАМЕРЫ", "CENTER_2D"));
                // the template's number has one digit: the well К-5 finds it as К-005
                Directory.CreateDirectory(Path.Combine(dir, "ТИПОВЫЕ"));
                // The template drawing holds a single line, so a block with one entity shows that
                // the template was copied once.
                File.WriteAllText(Path.Combine(dir, "ТИПОВЫЕ", "К-5.dwg"), "CADHOST DRAWING 1\nobject 20 Line\n ownerId #8\n start (-1 0 0)\n end (1 0 0)\n");
                Assert.Null(session.Run("PSM_CIVIL_COL_3D", "Да"));
                // The second run places another reference but must reuse the block made by the
                // first.
                Assert.Null(session.Run("PSM_CIVIL_COL_3D", "Да"));
                // Saved while the domain still lives; the file is read back after the domain is
                // unloaded.
                session.Save(Path.Combine(dir, "out.dwg"));
            }
            finally { AppDomain.Unload(domain); }

            // A database with no default drawing and no document, filled from the saved file.
            using (var db = new Database(false, true))
            {
                db.ReadDwgFile(Path.Combine(dir, "out.dwg"), FileShare.Read, false, "");
                using (var tr = db.TransactionManager.StartTransaction())
                {
                    var block = (BlockTableRecord)tr.GetObject(((BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead))["_ИКП_К_005_3D"], OpenMode.ForRead);
                    // One entity in _ИКП_К_005_3D: the template line was not copied a second time.
                    Assert.Single(block.Cast<ObjectId>());
                    var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                    var refs = ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<BlockReference>().ToList();
                    // There is one reference per run, each with the 2D block's rotation of 0.5.
                    Assert.Equal(2, refs.Count);
                    Assert.All(refs, r => Assert.Equal(0.5, r.Rotation));
                }
            }
        }

        [Fact]
        public void Sheets_without_a_number_text_are_each_saved_to_a_file_of_their_own()
        {
            // Two lines on layer РАМКА span x 0 to 10 and 20 to 30, and the only number text is at
            // (50,50), away from both.
            var session = Start(
                "object 40 Line\n ownerId #8\n layer \"РАМКА\"\n start (0 0 0)\n end (10 10 0)\n" +
                "object 41 Line\n ownerId #8\n layer \"РАМКА\"\n start (20 0 0)\n end (30 10 0)\n" +
                "object 42 DBText\n ownerId #8\n layer \"НОМЕР\"\n position (50 50 0)\n textString \"7\"\n",
                out string dir, out var domain);
            try
            {
                Directory.CreateDirectory(Path.Combine(dir, "_участки"));
                File.WriteAllText(Path.Combine(dir, "_участки", "LIST_BUFFER.dwg"), "CADHOST DRAWING 1\nobject 20 Line\n ownerId #8\n start (0 0 0)\n end (5 5 0)\n");
                // The answers match the handles of the first РАМКА line (40) and the number text
                // (42), followed by the point 0,0.
                Assert.Null(session.Run("PSM_OBJECTS_TO_FILE", "40", "42", "0,0"));
            }
            finally { AppDomain.Unload(domain); }
            // Counted after the domain is unloaded: two files, one for each line on РАМКА.
            Assert.Equal(2, Directory.GetFiles(Path.Combine(dir, "РАМКА")).Length);
        }

        [Fact]
        public void Borehole_file_holds_the_borehole_block_with_its_definition_attributes_and_layers()
        {
            // A borehole block _PSM_SKVA_7 holds a circle and a NUM attribute definition in style
            // GOST. The drawing also has a circle on layer К1@К-1, a text "7", and a reference of
            // the block on layer СКВ carrying the attribute "7".
            var session = Start(
                "object 21 TextStyleTableRecord\n ownerId #3\n name \"GOST\"\n" +
                "object 22 LayerTableRecord\n ownerId #2\n name \"СКВ\"\n" +
                "object 30 BlockTableRecord\n ownerId #1\n name \"_PSM_SKVA_7\"\n" +
                "object 31 Circle\n ownerId #30\n center (0 0 0)\n radius 0.5\n" +
                "object 32 AttributeDefinition\n ownerId #30\n position (1 0 0)\n tag \"NUM\"\n textStyleId #21\n" +
                "object 40 Circle\n ownerId #8\n layer \"К1@К-1\"\n center (0 0 0)\n radius 1\n" +
                "object 41 DBText\n ownerId #8\n position (2 2 0)\n textString \"7\"\n" +
                "object 42 BlockReference\n ownerId #8\n layer \"СКВ\"\n position (0.2 0.1 0)\n blockTableRecord #30\n attributes [#43]\n" +
                "object 43 AttributeReference\n ownerId #42\n position (1.2 0.1 0)\n tag \"NUM\"\n textString \"7\"\n textStyleId #21\n",
                out string dir, out var domain);
            try
            {
                Directory.CreateDirectory(Path.Combine(dir, "SKVA"));
                // The template holds one line, the only Line expected in the exported file.
                File.WriteAllText(Path.Combine(dir, "SKVA", "шаблон.dwg"), "CADHOST DRAWING 1\nobject 20 Line\n ownerId #8\n start (-10 -10 0)\n end (10 -10 0)\n");
                // The answers match the handles of the circle (40), the text (41) and the block
                // reference (42).
                Assert.Null(session.Run("PSM_COL_SKVA_TO_FILE", "40", "41", "42"));
            }
            finally { AppDomain.Unload(domain); }

            using (var db = new Database(false, true))
            {
                // The file path carries К1 and К-001, matching the two parts of the circle's layer
                // К1@К-1, with the well number padded to three digits.
                db.ReadDwgFile(Path.Combine(dir, "SKVA", "К1", "PSM_SKVA_К-001.DWG"), FileShare.Read, false, "");
                using (var tr = db.TransactionManager.StartTransaction())
                {
                    var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                    var ents = ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead)).ToList();
                    Assert.Single(ents.OfType<Line>());
                    var br = Assert.Single(ents.OfType<BlockReference>());
                    // The reference keeps its layer, and the new file's layer table has СКВ.
                    Assert.Equal("СКВ", br.Layer);
                    Assert.True(((LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForRead)).Has("СКВ"));
                    // the reference points at a definition of this file, which holds the circle and the attribute definition
                    Assert.Equal(br.BlockTableRecord, ((BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead))["_PSM_SKVA_7"]);
                    var parts = ((BlockTableRecord)tr.GetObject(br.BlockTableRecord, OpenMode.ForRead)).Cast<ObjectId>()
                        .Select(id => tr.GetObject(id, OpenMode.ForRead)).ToList();
                    Assert.Single(parts.OfType<Circle>());
                    // GOST must be the new file's own text style, used by both the attribute
                    // definition and the attribute reference.
                    var gost = ((TextStyleTable)tr.GetObject(db.TextStyleTableId, OpenMode.ForRead))["GOST"];
                    Assert.Equal(gost, Assert.Single(parts.OfType<AttributeDefinition>()).TextStyleId);
                    var att = (AttributeReference)tr.GetObject(br.AttributeCollection[0], OpenMode.ForRead);
                    Assert.Equal("7", att.TextString);
                    Assert.Equal(gost, att.TextStyleId);
                }
            }
        }
    }
}
