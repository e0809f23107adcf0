/*
 * Runs the PSM_PSW_PROJ_TS command in the host on one route built from the given sections, then
 * checks the clipboard text. There is one row per section, ending in a tab and the numbers of its
 * pipes as "n-n" pairs joined by ", ".
 */
using System.Windows.Forms;
using CadHost;
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_Kernel;
using obmevel.psm_knl.psm_uni_Sec;
using obmevel.psm_knl.Sec_Clsses;
using Xunit;
using static milania.Tests.HostSetup;

namespace milania.Tests
{
    /// <summary>
    /// PSM_PSW_PROJ_TS: the list of the library sections the design routes use, each with the
    /// numbers of the pipes that use it, copied to the clipboard.
    /// </summary>
    [Collection("host")]
    public class SectionRangeTests
    {
        /// <summary>Runs the command on one route whose pipes have these sections (null: none); the clipboard after.</summary>
        static string Run(params psm_Universal_Sec[] secs)
        {
            Host h = Start();
            Libs lib = psm_Vars.psm_lib;
            Trasses routes = psm_Vars.PrTrasses;
            // The library and the route list are process-wide statics, so the finally block puts
            // the previous ones back.
            try
            {
                psm_Vars.psm_lib = new Libs();
                psm_Vars.psm_lib.Secs.Add(new psm_Universal_Sec("А"));
                psm_Vars.psm_lib.Secs.Add(new psm_Universal_Sec("Б"));
                Trassa tr = new Trassa(0, 0, new piket(0, 0));
                // Cleared so that the route's pipes are exactly the given sections, numbered from
                // 1 in argument order.
                tr.Trubs.Clear();
                foreach (psm_Universal_Sec s in secs)
                {
                    Communic c = new Communic();
                    c.prSecSt = s;
                    c.MyTrassa = tr;
                    tr.Trubs.Add(c);
                }
                psm_Vars.PrTrasses = new Trasses();
                psm_Vars.PrTrasses.Add(tr);
                // A known clipboard text is set first, so a result left by an earlier test cannot
                // pass.
                Clipboard.SetText("-");
                Assert.True(h.Run("PSM_PSW_PROJ_TS"));
                return Clipboard.GetText();
            }
            finally { psm_Vars.psm_lib = lib; psm_Vars.PrTrasses = routes; }
        }

        [Fact]
        public void PipesOfOneSection_ListedWithTheirNumbers()
        {
            psm_Universal_Sec a = new psm_Universal_Sec("А"), b = new psm_Universal_Sec("Б");
            // Pipes 1, 2 and 4 have А and pipe 3 has Б, so the rows end in "1-1, 2-2, 4-4" and
            // "3-3".
            string[] rows = Run(a, a, b, a).Split(new[] { "\r\n" }, System.StringSplitOptions.RemoveEmptyEntries);
            Assert.Equal(2, rows.Length);
            Assert.EndsWith("\t1-1, 2-2, 4-4", rows[0]);
            Assert.EndsWith("\t3-3", rows[1]);
        }

        [Fact]
        public void PipeWithoutSection_KeepsItsNumberAndIsNotListed()
        {
            psm_Universal_Sec a = new psm_Universal_Sec("А");
            // The first pipe has no section but still takes number 1, so the А pipes are 2 and 3.
            Assert.EndsWith("\t2-2, 3-3\r\n", Run(null, a, a));
        }
    }
}
