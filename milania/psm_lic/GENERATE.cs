/*
 * Derives a 12-character request key from the processor id. It takes the first 12 characters,
 * reverses them and replaces each character through a fixed letter table. licAudit builds the same
 * key and compares it with the text stored in the license file. save writes that file as Base64
 * text compressed with GZip, and open reverses both steps.
 */
using obmevel.psm_knl;
using System;
using System.IO;
using System.IO.Compression;
using System.Management;
using System.Text;
using System.Windows.Forms;
using psm_u_data;

namespace psm_lic
{
    public static class GENERATE
    {

        /// <summary>
        /// The license file is RESOURCES\psm_key.lic inside the application's work folder.
        /// </summary>
        public static string file_Lic()
        {
            string xdir = psm_function_system._sys_GetAppPathWork(true);
            return xdir + @"\RESOURCES\psm_key.lic";
        }
        public static string GET_OPEN_KEY()
        {

            string s;

            try
            {
                s = GET_PROC_ID();
                // An id shorter than 12 characters makes Substring throw, and the catch then
                // returns a message instead of a key.
                s = s.Substring(0, 12);
                s = ReverseString(s);
                s = ToCode(s);
                return s;
            }
            catch
            {
                return @"ключ запроса не получен.";
            }
        }
        /// <summary>
        /// Needs at least 12 characters, or Substring throws. For example, "ABCDEFGHIJKL" becomes
        /// "ABCD-EFGH-IJKL".
        /// </summary>
        public static string Presenter(string s)
        { return s.Substring(0, 4) + @"-" + s.Substring(4, 4) + @"-" + s.Substring(8, 4); }

        /// <summary>
        /// Maps the hex characters 0–9 and A–F, one to one, to letters. Any other character,
        /// lowercase hex included, gets the same letter as '0'.
        /// </summary>
        private static char ChToAlpha(char ch)
        {
            if (ch.ToString() == @"0") { return 'X'; }
            if (ch.ToString() == @"1") { return 'Y'; }
            if (ch.ToString() == @"2") { return 'P'; }
            if (ch.ToString() == @"3") { return 'A'; }
            if (ch.ToString() == @"4") { return 'B'; }
            if (ch.ToString() == @"5") { return 'C'; }
            if (ch.ToString() == @"6") { return 'K'; }
            if (ch.ToString() == @"7") { return 'M'; }
            if (ch.ToString() == @"8") { return 'N'; }
            if (ch.ToString() == @"9") { return 'O'; }
            if (ch.ToString() == @"A") { return 'T'; }
            if (ch.ToString() == @"B") { return 'V'; }
            if (ch.ToString() == @"C") { return 'S'; }
            if (ch.ToString() == @"D") { return 'W'; }
            if (ch.ToString() == @"E") { return 'U'; }
            if (ch.ToString() == @"F") { return 'G'; }

            return 'X';
        }
        /// <summary>
        /// This is the inverse of ChToAlpha. Letters outside the table give "X".
        /// </summary>
        private static string AlphaToCh(char ch)
        {
            if (ch == 'X') { return "0"; }
            if (ch == 'Y') { return "1"; }
            if (ch == 'P') { return "2"; }
            if (ch == 'A') { return "3"; }
            if (ch == 'B') { return "4"; }
            if (ch == 'C') { return "5"; }
            if (ch == 'K') { return "6"; }
            if (ch == 'M') { return "7"; }
            if (ch == 'N') { return "8"; }
            if (ch == 'O') { return "9"; }
            if (ch == 'T') { return "A"; }
            if (ch == 'V') { return "B"; }
            if (ch == 'S') { return "C"; }
            if (ch == 'W') { return "D"; }
            if (ch == 'U') { return "E"; }
            if (ch == 'G') { return "F"; }

            return "X";
        }

        /// <summary>
        /// Builds the string one character at a time, so the output is as long as the input.
        /// </summary>
        private static string ToCode(string s)
        {
            string res = "";
            char[] charArr = s.ToCharArray();
            foreach (char c in charArr)
            {
                res = res + ChToAlpha(c);
            }

            return res;
        }
        private static string DeCode(string s)
        {
            string res = "";
            char[] charArr = s.ToCharArray();
            foreach (char c in charArr)
            {
                res = res + AlphaToCh(c);
            }
            return res;
        }

        /// <summary>
        /// With several processors, the id of the last one enumerated is kept. If there are none,
        /// the result is "".
        /// </summary>
        public static string GET_PROC_ID()
        {
            string selt = "Win32_Processor";
            string selvar = "ProcessorId";

            string result = "";
            ManagementObjectSearcher mos = new ManagementObjectSearcher(@"root\CIMV2", "SELECT * FROM " + selt);

            foreach (ManagementObject mo in mos.Get())
            {
                result = Convert.ToString(mo[selvar]);
            }
            return result;
        }
        /// <summary>
        /// Returns false when the file is missing or unreadable, or when the id cannot be turned
        /// into a key. The comparison is exact and case-sensitive, so the stored text must be the
        /// 12-character code with no dashes.
        /// </summary>
        public static bool licAudit()
        {
            string ifile = open();
            if (ifile == "") { return false; }

            try
            {

                string s = GET_PROC_ID();
                s = s.Substring(0, 12);
                s = ReverseString(s);

                s = GENERATE.ToCode(s);
                return s == ifile;
            }
            catch
            {
                return false;
            }
        }
        public static string ReverseString(string str)
        {
            var charArr = str.ToCharArray();
            Array.Reverse(charArr);
            string resulString = new string(charArr);
            return resulString;
        }


        /// <summary>
        /// The text is first encoded as Base64 and then compressed by jobzip, overwriting any
        /// existing license file.
        /// </summary>
        public static void save(string openKey)
        {
            string str = openKey;
            string path = file_Lic();

            byte[] bytesToEncode = Encoding.UTF8.GetBytes(str);

            string encodedText = Convert.ToBase64String(bytesToEncode);
            jobzip(ref encodedText, path, true);

        }

        public static string open()
        {
            string path = file_Lic();
            // A missing file yields "", which licAudit treats as no license.
            if (!File.Exists(path)) { return ""; }

            try
            {
                string str = "";
                jobzip(ref str, path, false);

                var encodedDataAsBytes = Convert.FromBase64String(str);
                return Encoding.UTF8.GetString(encodedDataAsBytes);


            }
            catch (Exception e)
            {
                // A read, decompression or Base64 error is shown to the user, and the method
                // returns "".
                MessageBox.Show(e.Message);
                return "";
            }
        }


        /// <summary>
        /// Pack chooses the direction. true compresses str into a new file at path. false reads the
        /// file, decompresses it and replaces str with the decoded text.
        /// </summary>
        public static void jobzip(ref string str, string path, bool Pack)
        {
            if (Pack)
            {
                byte[] data = Encoding.UTF8.GetBytes(str);
                using (FileStream compressedFileStream = File.Create(path))
                {
                    using (var compressionStream = new GZipStream(compressedFileStream, CompressionMode.Compress))
                    {
                        // The compression stream is disposed inside the file stream's using, so
                        // the GZip data is completed before the file is closed.
                        compressionStream.Write(data, 0, data.Length);
                    }
                }

            }
            else
            {
                byte[] data = File.ReadAllBytes(path);
                // Decompression goes through StringExtension.GZipCompress with
                // CompressionMode.Decompress.
                var t = StringExtension.GZipCompress(data, CompressionMode.Decompress);
                str = Encoding.UTF8.GetString(t);
            }

        }




    }
}
