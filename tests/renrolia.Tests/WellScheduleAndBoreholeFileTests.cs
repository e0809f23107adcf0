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
    /// <summary>The sewer well schedule. The commands write into the folders that the
    /// configuration file names (the runner's cadrun.exe.config): each test runs them in an application domain
    /// of its own whose configuration file points the folders at a new one.</summary>
    public class WellScheduleAndBoreholeFileTests
    {
        /// <summary>Runs in the test's domain: opens the drawing (the host's text format) and runs a command.</summary>
        public class Session : MarshalByRefObject
        {
            Host host;

            public void Open(string path)
            {
                host = new Host(AppDomain.CurrentDomain.BaseDirectory);
                host.Load("renrolia");
                host.Open(path);
            }

            /// <summary>Runs the command, closing the message box it may end with; the host's report when it fails.</summary>
            public string Run(string command, params string[] answers)
            {
                var log = new StringWriter();
                var console = Console.Out;
                Console.SetOut(log);
                try
                {
                    using (var t = new Timer { Interval = 200 })
                    {
                        t.Tick += (s, e) => { foreach (var f in Application.OpenForms.Cast<Form>().ToList()) f.Close(); };
                        t.Start();
                        return host.Run(command, answers) ? null : log.ToString();
                    }
                }
                finally { Console.SetOut(console); }
            }

            public string Clipboard() => System.Windows.Forms.Clipboard.GetText();
        }

        /// <summary>A session in a new domain whose REVIT and WORK folders are the new folder dir, with the drawing opened.</summary>
        static Session Start(string drawing, out string dir, out AppDomain domain)
        {
            dir = Path.Combine(Path.GetTempPath(), "renrolia.Tests", Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            string config = Path.Combine(dir, "test.config");
            File.WriteAllText(config, "<configuration><appSettings>" +
                $"<add key=\"renrolia.REVIT\" value=\"{dir}\"/><add key=\"renrolia.WORK\" value=\"{dir}\"/></appSettings></configuration>");
            File.WriteAllText(Path.Combine(dir, "drawing.dwg"), "CADHOST DRAWING 1\n" + drawing);
            var setup = new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = config };
            domain = AppDomain.CreateDomain(dir, null, setup);
            var session = (Session)domain.CreateInstanceAndUnwrap(typeof(Session).Assembly.FullName, typeof(Session).FullName);
            session.Open(Path.Combine(dir, "drawing.dwg"));
            return session;
        }

        static string Well(int h, string name, double x, double y, string pipes) =>
            $"object {h} Autodesk.Civil.DatabaseServices.Structure\n ownerId #8\n networkName \"К1\"\n name \"{name}\"\n" +
            $" position ({x} {y} 100)\n diameterOrWidth 1.5\n pipes [{pipes}]\n";

        static string Pipe(int h, string a, string b) =>
            $"object {h} Autodesk.Civil.DatabaseServices.Pipe\n ownerId #8\n networkName \"К1\"\n startPoint ({a})\n endPoint ({b})\n innerDiameterOrWidth 0.3\n";

        [Fact]
        public void Sewer_schedule_lists_every_well_with_its_type_from_the_surface_at_the_well()
        {
            var session = Start(
                Well(20, "К-1", 0, 0, "#30") + Well(21, "К-2", 30, 0, "#30 #31") + Well(22, "К-3", 30, 40, "#31") +
                Pipe(30, "0 0 98.5", "30 0 98.2") + Pipe(31, "30 0 98.2", "30 40 97.9") +
                "object 40 Autodesk.Civil.DatabaseServices.TinSurface\n ownerId #8\n points [(0 0 101) (30 0 100.8) (30 40 100.5)]\n" +
                "object 50 DBText\n ownerId #8\n position (1 1 0)\n textString \"К-1\"\n", out string dir, out var domain);
            try
            {
                // no cover blocks: the sewer mode takes the depth from the surface at each well
                Assert.Null(session.Run("PSM_CIVIL_KAN_COL_TYPE", "40"));
                string[] rows = session.Clipboard().Split('\n');
                foreach (var well in new[] { "К-001", "К-002", "К-003" })
                    Assert.Single(rows, r => r.StartsWith("К1\t" + well + "\t||\tВГ-15\t"));
                Assert.Equal(3, File.ReadAllLines(Path.Combine(dir, "positions_test_01.txt")).Length);
            }
            finally { AppDomain.Unload(domain); }
        }
    }
}
