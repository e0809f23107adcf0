using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using CadHost;
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_Kernel;
using Point3d = Autodesk.AutoCAD.Geometry.Point3d;
using Xunit;
using static milania.Tests.HostSetup;

namespace milania.Tests
{
    /// <summary>
    /// The marker reload with its height texts, and the start data form's search of the main line a
    /// branch starts on.
    /// </summary>
    [Collection("host")]
    public class LoaderStartDataTests
    {
        [Fact]
        public void ReloadPikets_MatchesTextsOfBothLayerSets()
        {
            Host h = Start();
            if (psm_Vars.psmSettings == null) psm_Vars.psmSettings = psm_function_system.sys_Load_Settings("4");
            Settings s = psm_Vars.psmSettings;
            string[] old = { s.wsPikets, s.wsPikets_RED, s.wsacadTypes, s.Find_Hval };
            string red;
            s.wsPikets = "PIK_EX";
            s.wsPikets_RED = "PIK_PR";
            s.wsacadTypes = "КРУГ";
            s.Find_Hval = "Да";
            try
            {
                Add(h, new Circle(new Point3d(0, 0, 0), Vector3d.ZAxis, 0.5), "PIK_EX");
                Add(h, Txt("100,25", 1, 1, "PIK_EX"));
                red = Add(h, new Circle(new Point3d(100, 0, 0), Vector3d.ZAxis, 0.5), "PIK_PR");
                Add(h, Txt("101,5", 101, 1, "PIK_PR"));
                psm_Loader.Reload_all_pikets(false);
            }
            finally
            {
                s.wsPikets = old[0];
                s.wsPikets_RED = old[1];
                s.wsacadTypes = old[2];
                s.Find_Hval = old[3];
            }
            piket ex = Assert.Single(psm_Vars.mggtPiketsAll.Cast<piket>());
            Assert.Equal(100.25, ex.H1.H, 6);
            piket pr = Assert.Single(psm_Vars.RedPiketsAll.Cast<piket>());
            Assert.Equal(101.5, pr.H1.H, 6);
            Assert.Equal(2, Ents(h).OfType<Line>().Count(l => l.Layer == s.wsVector));
            Assert.NotNull(Ents(h).Single(e => e.Handle.ToString() == red).XData);
        }

        /// <summary>A route of the network type on the axis through the points, its pipes from height h1 to h2.</summary>
        static Trassa Route(string id, double h1, double h2, bool remote, params double[] xy)
        {
            piket axe = new piket(xy[0], xy[1]);
            for (int i = 2; i < xy.Length; i += 2) axe.Add(new piket(xy[i], xy[i + 1]));
            axe.ID = id;
            Trassa tr = new Trassa(h1, h2, axe);
            tr.TypeComm = "Водопровод";
            tr.RemoteSolution = remote;
            return tr;
        }

        /// <summary>
        /// A branch published to the server as well: its server copy starts where the branch does,
        /// but the height to take is the one of the other user's main line through that point.
        /// </summary>
        [Fact]
        public void StartData_BranchTakesMainLineHeightNotItsServerCopy()
        {
            Host h = Start();
            string axis = Add(h, Pl(0, 0, 0, 5));
            Trassa branch = Route(axis, 50, 49, false, 0, 0, 0, 5);
            Trasses local = new Trasses();
            local.Add(branch);
            psm_Vars.PrTrasses = local;
            psm_Vars.SvTrasses.Add(Route(axis, 50, 49, true, 0, 0, 0, 5));
            psm_Vars.SvTrasses.Add(Route("FFFF", 100, 98, true, -10, 0, 0, 0, 10, 0));
            int found = 0, moved = 0;
            double h1;
            try
            {
                using (FrmStartData f = new FrmStartData())
                    h1 = f.find_vvod_in_MyMagistral_in_LEFT(ref branch, ref found, ref moved);
            }
            finally
            {
                psm_Vars.SvTrasses.Clear();
            }
            Assert.Equal(99, h1, 6);
            Assert.Equal(1, found);
        }
    }
}
