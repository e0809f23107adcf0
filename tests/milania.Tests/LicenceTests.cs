/*
 * Checks that the licence code refuses work when there is neither a key file nor a licence server.
 * The audit is false, the key form shows the not-obtained text, and both server calls answer with
 * "333".
 */
using System.IO;
using Xunit;

namespace milania.Tests
{
    /// <summary>
    /// The licence checks stay shut without a key and without a licence server.
    /// </summary>
    [Collection("host")]
    public class LicenceTests
    {
        /// <summary>
        /// Settings are global and shared by the host collection, so they are created only when no
        /// earlier test has set them.
        /// </summary>
        public LicenceTests()
        {
            if (obmevel.psm_knl.psm_Global.psm_Vars.psmSettings == null)
                obmevel.psm_knl.psm_Global.psm_Vars.psmSettings = new obmevel.psm_knl.psm_Global.Settings();
        }

        [Fact]
        public void LicAudit_FalseWithoutKeyFile()
        {
            // Guards the next check: licAudit is shown false only for the case where no file
            // exists at the path file_Lic gives.
            Assert.False(File.Exists(psm_lic.GENERATE.file_Lic()));
            Assert.False(psm_lic.GENERATE.licAudit());
        }

        [Fact]
        public void OpenKeyForm_ShowsRequestKeyNotObtained()
        {
            using (psm_lic.FrmOpenKey f = new psm_lic.FrmOpenKey())
            {
                Assert.Equal(psm_lic.GENERATE.Presenter("ключ запроса не получен."), f.OpenKey);
            }
        }

        [Fact]
        public void Mgdlc_RegistrationRefusedWithoutServer()
        {
            string otvet = "", hash = "";
            new mgdlc().SendServer_REG("Win32_Processor", "ProcessorId", ref otvet, ref hash, new[] { "a", "b", "c", "d", "e", "f", "g" });
            Assert.Equal("333", otvet);
        }

        [Fact]
        public void Mgduser_NoOpenModeWithoutServer()
        {
            mgduser u = new mgduser();
            // openMode starts as "x", so the final check shows that the call overwrote it with an
            // empty string.
            string opType = "", info = "", openMode = "x";
            bool isBase = false;
            int days = 0;
            u.SendUserInfo(u.GetBuffer_2021_09_20_WORK(true, "1"), ref opType, ref info, ref isBase, ref days, "work", ref openMode);
            Assert.Equal("333", opType);
            Assert.Equal("", openMode);
        }
    }
}
