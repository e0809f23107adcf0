/*
 * Runs three Civil commands of the renrolia plug-in in an in-process host on entities added to its
 * database. The commands are the well register copied to the clipboard, the marking of storm
 * network crossings, and the making of typical well blocks. Each test builds its own host, adds
 * wells and pipes in one committed transaction and runs the command while open forms are closed.
 * It then reads the clipboard, the model space or the block table.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using CadHost;
using Xunit;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace renrolia.Tests
{
    public class CivilCommandsTests
    {
        static Host NewHost()
        {
            // the test runner may run a shadow copy: plug-ins are loaded from the output folder
            var host = new Host(AppDomain.CurrentDomain.BaseDirectory);
            host.Load("renrolia");
            return host;
        }

        /// <summary>
        /// Every test pipe has inner diameter 0.3; only the network and the end points vary.
        /// </summary>
        static Pipe Pipe(string network, Point3d a, Point3d b) =>
            new Pipe { NetworkName = network, StartPoint = a, EndPoint = b, InnerDiameterOrWidth = 0.3 };

        static Structure Well(string name, Point3d pos) => new Structure { Name = name, NetworkName = "К1", Position = pos };

        /// <summary>
        /// Entities are appended to model space and registered with the transaction, and the commit
        /// stores them before the command runs.
        /// </summary>
        static void Add(Host host, params Entity[] ents)
        {
            using (var tr = host.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(host.Database), OpenMode.ForWrite);
                foreach (var e in ents) { ms.AppendEntity(e); tr.AddNewlyCreatedDBObject(e, true); }
                tr.Commit();
            }
        }

        static List<Entity> ModelSpace(Host host)
        {
            using (var tr = host.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(host.Database), OpenMode.ForRead);
                return ms.Cast<ObjectId>().Select(id => (Entity)tr.GetObject(id, OpenMode.ForRead)).ToList();
            }
        }

        /// <summary>Runs the command, closing the message box it may end with; fails with the host's report.</summary>
        static void Run(Host host, string command)
        {
            // Console output is captured so that a failed run reports the host's text in the
            // assert message; the old writer is restored in finally.
            var log = new System.IO.StringWriter();
            var console = Console.Out;
            Console.SetOut(log);
            try
            {
                // Every 200 ms the timer closes each open form, so a modal message box cannot
                // block host.Run.
                using (var t = new Timer { Interval = 200 })
                {
                    t.Tick += (s, e) => { foreach (var f in Application.OpenForms.Cast<Form>().ToList()) f.Close(); };
                    t.Start();
                    Assert.True(host.Run(command), log.ToString());
                }
            }
            finally { Console.SetOut(console); }
        }

        [Fact]
        public void Well_register_goes_to_the_clipboard_with_bottom_level_and_turn()
        {
            var host = NewHost();
            // К-1 is at x = 0 and К-2 at x = 30; the first pipe runs from К-1 to К-2, falling from
            // 98.5 to 98.2, and the second leaves К-2 towards (30,40) at 97.9.
            Add(host,
                Well("К-1", new Point3d(0, 0, 100)),
                Well("К-2", new Point3d(30, 0, 99.5)),
                Pipe("К1", new Point3d(0, 0, 98.5), new Point3d(30, 0, 98.2)),
                Pipe("К1", new Point3d(30, 0, 98.2), new Point3d(30, 40, 97.9)));

            Run(host, "PSM_CIVIL_COLS_LIST");

            string[] rows = Clipboard.GetText().Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
            // The header row comes first, then one row per well, three rows in all.
            Assert.Equal("номер\txyотм. дна\tповорот", rows[0]);
            Assert.Equal(3, rows.Length);
            var k1 = rows[1].Split('\t');
            var k2 = rows[2].Split('\t');
            Assert.Equal("К-1", k1[0]);
            // Field 4 of a well row is the bottom level and field 5 the turn, here compared with
            // π/2.
            Assert.Equal(98.5, double.Parse(k1[4]), 6);
            Assert.Equal(Math.PI / 2, double.Parse(k1[5]), 6);
            // the lower of the two pipe ends at К-2; its turn comes from the first pipe reaching it
            Assert.Equal("К-2", k2[0]);
            Assert.Equal(98.2, double.Parse(k2[4]), 6);
            Assert.Equal(Math.PI / 2, double.Parse(k2[5]), 6);
        }

        [Fact]
        public void Crossings_of_the_storm_network_with_others_are_marked_and_labelled()
        {
            var host = NewHost();
            // К2_ОС-1 lies on y = 0 from x = 0 to 20; the В1 pipe at x = 10 crosses it, and the
            // one at x = 30 lies past its end.
            Add(host,
                Pipe("К2_ОС-1", new Point3d(0, 0, 0), new Point3d(20, 0, 0)),
                Pipe("К2_ОС-2", new Point3d(5, -5, 0), new Point3d(5, 5, 0)),
                Pipe("В1", new Point3d(10, -5, 0), new Point3d(10, 5, 0)),
                Pipe("В1", new Point3d(30, -5, 0), new Point3d(30, 5, 0)));

            Run(host, "PSM_CIVIL_PERES_PLAN");

            var ents = ModelSpace(host);
            // only К2_ОС against the other networks: the two К2_ОС pipes crossing at (5,0) are not marked
            var marks = ents.OfType<Circle>().ToList();
            Assert.Single(marks);
            Assert.Equal(new Point3d(10, 0, 0), marks[0].Center);
            Assert.Equal(0.25, marks[0].Radius);
            var label = Assert.Single(ents.OfType<MLeader>());
            Assert.Contains("В1", label.MText.Contents);
        }

        [Fact]
        public void Typical_blocks_are_made_for_the_wells_after_one_whose_name_has_no_dash()
        {
            var host = NewHost();
            // К1 has no dash, yet the later well К-7 still gets its block, named with the number
            // padded to three digits: _ИКП_К_007.
            Add(host, Well("К1", new Point3d(0, 0, 100)), Well("К-7", new Point3d(30, 0, 100)));

            Run(host, "PSM_CIVIL_COL_TYPE");

            using (var tr = host.Database.TransactionManager.StartTransaction())
                Assert.True(((BlockTable)tr.GetObject(host.Database.BlockTableId, OpenMode.ForRead)).Has("_ИКП_К_007"));
        }
    }
}
