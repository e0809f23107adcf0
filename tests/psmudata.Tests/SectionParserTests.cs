using milania;
using Xunit;

namespace psmudata.Tests
{
    public class SectionParserTests
    {
        [Fact]
        public void Existing_network_section_is_read_into_rows_of_pipes()
        {
            // two rows: three 110 mm pipes 50 mm apart on a 200 mm row height, then two 160 mm pipes to the right
            NetWork_Sec sec = Sec_functions.CreateSec("3x110/200+R2х160", "50,50+100");
            Assert.Equal(2, sec.RecTrubs.Count);
            Assert.Equal(new[] { 50, 50, 0 }, sec.RecTrubs[0].trubs.ConvertAll(p => p.offsetX));
            Assert.Equal("C", sec.RecTrubs[0].aligment);
            Assert.Equal("R", sec.RecTrubs[1].aligment);
            Assert.Equal(430, sec.SecW());
            Assert.Equal(110 + 200 + 160, sec.SecH());
            // a right-aligned row ends at the right edge of the widest row
            Assert.Equal(-0.125, sec.RecTrubs[1].posPipe(0, 0), 6);
        }
    }
}
