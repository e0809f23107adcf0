/*
 * Tests the seat manager Lcm on a fresh temporary server folder. Work is refused without a licence
 * file or for a different organisation id. Seats added by one instance are saved in the folder,
 * read by another instance and removed.
 */
using System;
using System.IO;
using psm_u_data;
using Xunit;

namespace psmudata.Tests
{
    public class LcmTests
    {
        static string NewServerFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), "lcm_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        [Fact]
        public void QueryWork_is_refused_without_a_licence_file()
        {
            string srv = NewServerFolder();
            var lcm = new Lcm(srv);
            // An empty folder has no licence file, so the seat count is 0.
            Assert.Equal(0, lcm.LicCount(srv));
            Assert.False(lcm.QueryWork(lmGlobalData.GET_ID_ORG(), new Worker("ivanov"), srv));
            Assert.Empty(lcm.works);
        }

        [Fact]
        public void QueryWork_is_refused_for_another_organisation()
        {
            string srv = NewServerFolder();
            // a licence file whose organisation id (bytes at 17, 1228, 3675, 1903) is 7, with 5 seats
            var buff = new byte[5120];
            buff[17] = 7; buff[47] = 5;
            File.WriteAllBytes(Path.Combine(srv, "psm_lmt.pstt"), buff);
            var lcm = new Lcm(srv);
            // Organisation 8 asks against a file holding 7: the request is refused and no seat is
            // recorded.
            Assert.False(lcm.QueryWork(8, new Worker("ivanov"), srv));
            Assert.Empty(lcm.works);
        }

        [Fact]
        public void Seats_are_kept_in_the_server_folder_and_released()
        {
            string srv = NewServerFolder();
            var lcm = new Lcm(srv);
            Assert.True(lcm.add(new Worker("ivanov")));
            Assert.True(lcm.add(new Worker("petrov")));

            // A second instance on the same folder sees both seats only through load, which shows
            // that add wrote them to the folder.
            var other = new Lcm(srv);
            Assert.True(other.load());
            Assert.Equal(new[] { "ivanov", "petrov" }, other.works.ConvertAll(w => w.UserName));
            Assert.True(other.SendMessageUse("petrov"));

            Assert.True(other.RemoveWork("ivanov"));
            // A second removal of the same name reports false.
            Assert.False(other.RemoveWork("ivanov"));
            // A third instance reloads to show that the removal reached the folder.
            var third = new Lcm(srv);
            third.load();
            Assert.Null(third.find("ivanov"));
            Assert.NotNull(third.find("petrov"));
        }
    }
}
