/*
 * Checks that GZipCompress round-trips a Cyrillic route XML string in code page 1251, and a byte
 * array, through compress and decompress.
 */
using System.IO.Compression;
using System.Text;
using psm_u_data;
using Xunit;

namespace psmudata.Tests
{
    public class StringExtensionTests
    {
        [Fact]
        public void Route_xml_survives_the_gzip_base64_round_trip_in_1251()
        {
            var enc = Encoding.GetEncoding(1251);
            string xml = "<Trassa><Name>Канализация К1</Name></Trassa>";
            string packed = xml.GZipCompress(CompressionMode.Compress, enc);
            // The packed form must differ from the input, so a call that returned its input
            // unchanged would fail here.
            Assert.NotEqual(xml, packed);
            Assert.Equal(xml, packed.GZipCompress(CompressionMode.Decompress, enc));
        }

        [Fact]
        public void Bytes_survive_the_gzip_round_trip()
        {
            byte[] data = Encoding.UTF8.GetBytes("ключ запроса");
            byte[] packed = StringExtension.GZipCompress(data, CompressionMode.Compress);
            Assert.Equal(data, StringExtension.GZipCompress(packed, CompressionMode.Decompress));
        }
    }
}
