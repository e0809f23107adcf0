/*
 * Holds in-memory groups of surface data. A Groupe_Povs of one Type keeps several sources. Each
 * source, tagged with its file name, keeps named psm_local_povs, and each of those carries drawing
 * paths, pens, a range and arrays of points and triangles. Finalizers clear the lists when objects
 * are collected. StringExtension gzips byte arrays, and gzips strings to and from Base64 text.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO.Compression;
using System.Linq;
using System.Text;
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Global;

namespace milania
{
    public class Groupe_Povs
    {
        public int Type;
        public List<Data_LandXML> Sources;
        /// <summary>
        /// Starts with an empty source list, so Sources can be added to at once.
        /// </summary>
        public Groupe_Povs(int type)
        {
            Type = type;
            Sources = new List<Data_LandXML>();
        }
        /// <summary>
        /// Clears Active on every item of every source, leaving none marked active.
        /// </summary>
        public void ResetActive()
        {
            foreach (var s in Sources)
            {
                foreach (var p in s.Povs)
                {
                    p.Active = false;
                }
            }
        }
        /// <summary>
        /// The finalizer empties and drops the source list; it does not touch the items inside.
        /// </summary>
        ~Groupe_Povs()
        {
            Sources.Clear();
            Sources = null;
        }
    }
    public class Data_LandXML
    {       
        public int User_Select_Count;
        public string FileName;
        public List<psm_local_povs> Povs;
        public Data_LandXML(string File)
        {
            FileName = File;
            Povs = new List<psm_local_povs>();
        }
        ~Data_LandXML()
        {
            Povs.Clear();
            Povs = null;
        }
    }
    public class psm_local_povs
    {
        /// <summary>
        /// Pens made per item: magenta for the active state and orange for the other.
        /// </summary>
        public Pen penActive = new Pen(Color.Magenta);
        public Pen penIclPro = new Pen(Color.Orange);
        public bool Active;
        public bool user_Select;
        public string Name;
        public GraphicsPath Path;
        public GraphicsPath Path_HOR;
        public psm_Kernel.piket Range;
        public psm_Kernel.arrPikets piks;
        public psm_Kernel.arrPikets trgs;
        public Data_LandXML parentLandXML;
        /// <summary>
        /// Creates empty point and triangle arrays, so callers can add to them at once. Paths and
        /// Range stay null until set elsewhere.
        /// </summary>
        public  psm_local_povs(string name, Data_LandXML parent)
        {
            trgs = new psm_Kernel.arrPikets();
            piks = new psm_Kernel.arrPikets();
            Name = name;
        }
        ~psm_local_povs()
        {
            trgs.Clear();
            piks.Clear();
            trgs = null;
            piks = null;
        }
    }
    static class StringExtension
    {
        /// <summary>
        /// Compress gzips the buffer. Any other mode gunzips it. The encoding argument is not used
        /// for byte input.
        /// </summary>
        public static byte[] GZipCompress(byte[] buffer, System.IO.Compression.CompressionMode mode, System.Text.Encoding encoding)
        {
            if (mode == System.IO.Compression.CompressionMode.Compress)
            {
                using (var ms = new System.IO.MemoryStream())
                {
                    using (var zip = new System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress))
                    {
                        using (var msStream = new System.IO.MemoryStream(buffer))
                        {
                            msStream.CopyTo(zip);
                        }
                    }
                    // ToArray is called after the GZipStream is disposed. Disposing writes the
                    // final gzip block, so reading earlier would give incomplete data.
                    return ms.ToArray();
                }
            }
            else
            {
                using (var msStream = new System.IO.MemoryStream())
                {                
                    using (var msBuffer = new System.IO.MemoryStream(buffer))
                    using (var zip = new System.IO.Compression.GZipStream(msBuffer, mode))
                        zip.CopyTo(msStream);
                    return msStream.ToArray();
                }
            }

        }

        /// <summary>
        /// Compress encodes the string with the given encoding, gzips it and returns Base64 text.
        /// Otherwise it decodes Base64, gunzips it, and decodes the bytes with the same encoding,
        /// which must match the one used to compress.
        /// </summary>
        public static string GZipCompress(this string s, System.IO.Compression.CompressionMode mode, System.Text.Encoding encoding)
        {
            if (mode == System.IO.Compression.CompressionMode.Compress)
            {
                using (var ms = new System.IO.MemoryStream())
                {
                    using (var zip = new System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress))
                    {
                        using (var msStream = new System.IO.MemoryStream(encoding.GetBytes(s)))
                        {
                            msStream.CopyTo(zip);
                        }
                    }
                    return Convert.ToBase64String(ms.ToArray());
                }
            }
            else
            {
                using (var msStream = new System.IO.MemoryStream())
                {
                    using (var msString = new System.IO.MemoryStream(Convert.FromBase64String(s)))
                    using (var zip = new System.IO.Compression.GZipStream(msString, mode))
                        zip.CopyTo(msStream);
                    // Bytes are decoded only after the whole stream is copied, so multi-byte
                    // characters are not split between reads.
                    return encoding.GetString(msStream.ToArray());
                }
            }

        }
    }

}
