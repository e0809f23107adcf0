/*
 * Turns a set of psm_Kernel points and triangles into a binary or text layout, compresses it with
 * StringExtension.GZipCompress and reports the sizes in a message box. GetBytes copies an int or
 * double into a byte array in the machine's native byte order through an unsafe pointer.
 * Compress_TRGS_BIN uses it to build a flat record stream and writes the compressed bytes to a
 * file, while Compress_TRGS builds a text form from pikToStr and trgToStr and only reports its
 * sizes.
 */
using obmevel.psm_knl;
using System;
using System.Collections.Generic;
using System.Management;
using System.Text;
using System.Windows.Forms;

namespace milania
{
    class psm_zip
    {
        public static Byte[] GetBytes(Int32 value)
        {
            Byte[] tmp = new Byte[sizeof(Int32)];
            // Needs compiling with unsafe code enabled; the fixed statement pins the array while
            // the value is written through the pointer.
            unsafe
            {
                fixed (Byte* p = tmp) *((Int32*)p) = value;
            }
            return tmp;
        }

        public static Byte[] GetBytes(double value)
        {
            Byte[] tmp = new Byte[sizeof(double)];
            unsafe
            {
                fixed (Byte* p = tmp) *((double*)p) = value;
            }
            return tmp;
        }

        public static void Compress_TRGS_BIN(psm_Kernel.arrPikets trgs, psm_Kernel.arrPikets piks, bool asRed)
        {
            if (trgs == null || piks == null) return;

            List<byte> data = new List<byte>();

            // Binary layout: point count, then per point a 4-byte id and four 8-byte doubles (x,
            // y, H1, and H2 or -999), then triangle count and three 4-byte ids per triangle; e.g.
            // 2 points and 1 triangle take 4 + 72 + 4 + 12 = 92 bytes.
            data.AddRange(GetBytes(piks.Count));

            foreach (var p in piks)
            {
                /// высота точки
                double hr = p.H2 != null ? p.H2.H : -999;
                /// красная высота точки
                double h = p.H1.H;
                /// номер
                int id = Int32.Parse(p.ID, System.Globalization.NumberStyles.HexNumber);
                /// координаты
                double x = p.x;
                double y = p.y;

                // The id was parsed as hexadecimal; a non-hex ID throws FormatException before
                // anything is written.
                data.AddRange(GetBytes(id));
                data.AddRange(GetBytes(x));
                data.AddRange(GetBytes(y));
                data.AddRange(GetBytes(h));
                data.AddRange(GetBytes(hr));
            }

            data.AddRange(GetBytes(trgs.Count));
            foreach (var tr in trgs)
            {
                ///  id всех точек треугольника
                int id = Int32.Parse(tr.ID, System.Globalization.NumberStyles.HexNumber);
                // A triangle is stored as its own ID plus the IDs reached by following GetBase
                // once and twice.
                int id1 = Int32.Parse(tr.GetBase().ID, System.Globalization.NumberStyles.HexNumber);
                int id2 = Int32.Parse(tr.GetBase().GetBase().ID, System.Globalization.NumberStyles.HexNumber);

                data.AddRange(GetBytes(id));
                data.AddRange(GetBytes(id1));
                data.AddRange(GetBytes(id2));
            }

            var enc = new UTF8Encoding();
            var CompressData = StringExtension.GZipCompress(data.ToArray(), System.IO.Compression.CompressionMode.Compress, enc);
            // The compressed bytes are decompressed again so the message box can show the
            // original, compressed and round-trip lengths.
            var Decode_data = StringExtension.GZipCompress(CompressData, System.IO.Compression.CompressionMode.Decompress, enc);

            MessageBox.Show("[" + data.Count + "]" + "\n"
                + "[" + CompressData.Length + "]" + "\n"
                + "[" + Decode_data.Length + "]");

            string path = "c:\\work\\trgs.rpsm";
            // The compressed bytes overwrite any existing file at this fixed path.
            System.IO.File.WriteAllBytes(path, CompressData);
        }

        public static string pikToStr(psm_Kernel.piket p)
        {
            string str;
            // Fields are separated by '|', and H2 is added only when present, so a point has three
            // or four fields.
            str = p.H1.H.ToString();
            if (p.H2 != null) str += "|" + p.H2.H.ToString();

            return p.x.ToString() + "|"
                + p.y.ToString() + "|"
                + str;
        }
        public static string trgToStr(psm_Kernel.piket t)
        {
            return t.ID + "|" +
                t.GetBase().ID + "|" +
                t.GetBase().GetBase().ID;
        }

        public static void Compress_TRGS(psm_Kernel.arrPikets trgs, psm_Kernel.arrPikets piks, bool asRed, int RoundDbl)
        {
            if (trgs == null || piks == null) return;

            string str = "";
            str += piks.Count + "\n";
            // Point strings follow the count line directly, with no separator between consecutive
            // points; triangles are appended the same way.
            foreach (var p in piks) str += pikToStr(p);

            string str2 = "";
            str2 += trgs.Count + "\n";
            foreach (var p in trgs) str2 += trgToStr(p);

            var str1 = str + str2;

            var enc = new UTF8Encoding();
            var CompressData = StringExtension.GZipCompress(str1, System.IO.Compression.CompressionMode.Compress, enc);
            var Decode_data = StringExtension.GZipCompress(CompressData, System.IO.Compression.CompressionMode.Decompress, enc);

            // Nothing is written to disk here; the result is only reported as three lengths.
            MessageBox.Show("[" + str1.Length + "]" + "\n"
                + "[" + CompressData.Length + "]" + "\n"
                + "[" + Decode_data.Length + "]");
        }
    }
}
