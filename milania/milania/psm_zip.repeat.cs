/*
 * Serializes two point collections, piks and trgs, into compact form and reports the resulting
 * sizes. Each point record holds an ID parsed from hex text, x, y and two heights. Each trgs entry
 * holds its own ID plus the IDs of its base and of that base's base. Compress_TRGS_BIN
 * gzip-compresses a binary buffer, decompresses it again to show the three lengths in a message
 * box, and writes the compressed bytes to a file. Compress_TRGS builds colon-separated text,
 * round-trips it the same way, and only shows the lengths.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;

using System.IO;
using System.Globalization;
using System.IO.Compression;

using System.Text;

using Microsoft.Win32.SafeHandles;

using acaDb = Autodesk.AutoCAD.DatabaseServices;

using obmevel.psm_knl;
using obmevel.psm_knl.Table;
using obmevel.psm_knl.Utils;
using obmevel.psm_knl.psm_css;
using obmevel.psm_knl.psm_css.psm_templater;


namespace milania
{
    class psm_zip
    {
        /// <summary>
        /// Writes the value through a pinned pointer, so the 4 or 8 bytes are in the machine's
        /// native byte order. This requires compiling with unsafe code allowed.
        /// </summary>
        public static unsafe byte[] GetBytes(int value)
        {
            var bytes = new byte[4];
            fixed (byte* b = bytes)
            {
                *((int*)b) = value;
            }
            return bytes;
        }
        public static unsafe byte[] GetBytes(double value)
        {
            var bytes = new byte[8];
            fixed (byte* b = bytes)
            {
                *((double*)b) = value;
            }
            return bytes;
        }
        /// <summary>
        /// Layout: an int count, then 36 bytes per point (int id and four doubles), then an int
        /// count and 12 bytes per trgs entry. For 2 points and 1 entry that is 4+72+4+12 = 92 bytes
        /// before compression.
        /// </summary>
        public static void Compress_TRGS_BIN(obmevel.psm_knl.psm_Kernel.arrPikets trgs, obmevel.psm_knl.psm_Kernel.arrPikets piks, bool asRed)
        {
            List<byte> bdata = new List<byte>();

            if (trgs == null || piks == null)return;
            bdata.AddRange(GetBytes(piks.Count));
            foreach (obmevel.psm_knl.psm_Kernel.piket p in piks)
            {
                // -999 marks a missing H2. H1 must be present.
                double h2 = p.H2 != null ? p.H2.H : -999;
                    double h1 = p.H1.H; 

                    // The ID must be hex text that fits an int, or int.Parse throws and nothing is
                    // written.
                    int id = int.Parse(p.ID, System.Globalization.NumberStyles.HexNumber);

                double x=p.x;
                double y=p.y;

                bdata.AddRange(GetBytes(id));
                bdata.AddRange(GetBytes(x));
                bdata.AddRange(GetBytes(y));
                bdata.AddRange(GetBytes(h1));
                bdata.AddRange(GetBytes(h2));
            }

            bdata.AddRange(GetBytes(trgs.Count));
            foreach (obmevel.psm_knl.psm_Kernel.piket p in trgs)
            {
                int idChild = int.Parse(p.ID, System.Globalization.NumberStyles.HexNumber);
                // Each trgs entry needs a base, and that base needs a base of its own.
                int idparent = int.Parse(p.GetBase().ID, System.Globalization.NumberStyles.HexNumber);
                int idThesameParTrg = int.Parse(p.GetBase().GetBase().ID, System.Globalization.NumberStyles.HexNumber);

                bdata.AddRange(GetBytes(idChild));
                bdata.AddRange(GetBytes(idparent));
                bdata.AddRange(GetBytes(idThesameParTrg));
            }

            UTF8Encoding s8 = new UTF8Encoding();
            byte[] Bytes = StringExtension.GZipCompress(bdata.ToArray(), CompressionMode.Compress, s8);


                byte[] HBytes = Bytes;

                // Decompressing the compressed bytes gives a length to compare with bdata.Count in
                // the message.
                byte[] HBytes2 = StringExtension.GZipCompress(HBytes, CompressionMode.Decompress, s8);

                MessageBox.Show("[" + bdata.Count + "]" + '\n' +  "[" + HBytes.Length + "]" + '\n' +  "[" + HBytes2.Length+"]");
                string st = @"c:\work\trgs.rpsm";

                File.WriteAllBytes(st, HBytes);
        }
        /// <summary>
        /// Produces a count line and then "ID:x:y:H1:H2" lines, with x and y rounded to RoundDbl
        /// digits and heights formatted by FH with asRed and "#.00". H2 is empty when missing. Then
        /// come a trgs count line and "ID:baseID:baseBaseID" lines.
        /// </summary>
        public static void Compress_TRGS(obmevel.psm_knl.psm_Kernel.arrPikets trgs, obmevel.psm_knl.psm_Kernel.arrPikets piks, bool asRed,int RoundDbl)
        {
            if(trgs==null||piks==null)return;

            UTF8Encoding s8 = new UTF8Encoding();
            string data = "";

                string pik = "";

                pik = piks.Count + "\n";
                foreach (obmevel.psm_knl.psm_Kernel.piket p in piks)
                {

                    string h2 = "";
                    if (p.H2 != null) h2 = p.H2.FH(asRed,"#.00");

                    pik = pik  +
                         p.ID +
                         ":" + Math.Round(p.x, RoundDbl) + ":" + Math.Round(p.y, RoundDbl) + ":" + p.H1.FH(asRed, "#.00") + ":" + h2 + "\n";
                }

                data = trgs.Count + "\n";
                foreach (obmevel.psm_knl.psm_Kernel.piket p in trgs)
                {
                    data += p.ID + ":" + p.GetBase().ID + ":" + p.GetBase().GetBase().ID + "\n";;
                }

                string Block = pik + data;

                // The string overload returns a string, so the three lengths in the message
                // compare the text, the compressed form and the restored form.
                string Bytes = StringExtension.GZipCompress(Block, CompressionMode.Compress, s8);

                
                string HBytes = StringExtension.GZipCompress(Bytes, CompressionMode.Decompress, s8);

                MessageBox.Show("[" + Block.Length + "]" + '\n' +  "[" + Bytes.Length + "]" + '\n' +  "[" + HBytes.Length+"]");
        }
    }
}
