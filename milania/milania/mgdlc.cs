/*
 * Builds a machine identifier from one WMI property plus the computer name, hashed with MD5 into
 * uppercase hex, and posts it with other data to a license server as HTTP form posts. Each public
 * sender first calls Gener_ID, returns the hash through a ref parameter, then calls SubmitData or
 * SubmitData_01. Those write the server's reply, or "333" on any exception, into the ref otvet.
 * The server host comes from psm_Global.psm_Vars.psmSettings.LIC_SERVER. GetComponent also reads
 * shared psm_Vars state (NEXT_QUERY, OLD_OTVET, SERVER_VER) to reuse a stored reply or skip the
 * request.
 */
using System;
using System.Linq;
using System.Text;
using System.Management;
using System.Windows.Forms;
using System.Net;
using System.IO;
using obmevel.psm_knl;
using System.Security.Cryptography;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.ApplicationServices.Core;

namespace milania
{
    public class mgdlc
    {
        /// <summary>
        /// The URL properties are rebuilt on every access, so a change to LIC_SERVER takes effect
        /// on the next request.
        /// </summary>
        private static string URL_FOR_REG { get { return "http://" + psm_Global.psm_Vars.psmSettings.LIC_SERVER + "/change/regsrv.php"; } }      //регистрация
        protected static string URL_FOR_WORK { get { return "http://" + psm_Global.psm_Vars.psmSettings.LIC_SERVER + "/change/jobsrv.php"; } }
        protected static string URL_OLD_SRV { get { return "http://" + psm_Global.psm_Vars.psmSettings.LIC_SERVER + "/change/echopost.php"; } }    //старый сервер

        public void SendServer(string hwclass, string syntax, ref string otvet, ref string Hash)
        {
            string id = Gener_ID(hwclass, syntax);
            Hash = id;
            otvet = "";
            // An empty id means Gener_ID failed, so no request is sent and both Hash and otvet
            // stay empty.
            if (id == "")
                return;
            string type = "prf";
            SubmitData_01(id, type, ref otvet, URL_OLD_SRV);
        }

        public string GenerPassw(int Lens = 8)
        {
            string chars = "abcdefgijkmnopqrstwxyzABCDEFGHJKLMNPQRSTWXYZ0123456789"; //исключена цифра 1 и буква l
            string ch_w = "";
            using (RNGCryptoServiceProvider rnd = new RNGCryptoServiceProvider()) //генератор чисел
            {
                byte[] buf = new byte[4];
                for (int a = 0; a < Lens; a++)
                {
                    rnd.GetBytes(buf);
                    // Four random bytes become a uint, and the remainder picks from the 54
                    // characters; for example, 1000 % 54 = 28 selects 'G'. A Lens of zero or less
                    // returns an empty string.
                    int rn = (int)(BitConverter.ToUInt32(buf, 0) % (uint)chars.Length);
                    ch_w = ch_w + chars[rn];
                }
            }
            return ch_w;
        }
        // ========================================
        public void SendServer_REG(string hwclass, string syntax, ref string otvet, ref string Hash, string[] data) //регистрация
        {

            // data needs at least seven elements (indexes 0 to 6), or indexing throws, and nothing
            // here catches it. Unlike SendServer, an empty id is not checked, so registration goes
            // ahead with an empty id field.
            string id = Gener_ID(hwclass, syntax);
            Hash = id;
            otvet = "";
            // Each field has "|" removed so the pipe stays a clean separator between the eight
            // fields: data0, data1, data2, id, then data3 to data6.
            string StrForSend = data[0].Replace("|", "") + "|" + data[1].Replace("|", "") + "|" + data[2].Replace("|", "") + "|" + id.Replace("|", "")
                + "|" + data[3].Replace("|", "") + "|" + data[4].Replace("|", "") + "|" + data[5].Replace("|", "") + "|" + data[6].Replace("|", "");
            StrForSend = StrForSend.Replace("(", "");
            StrForSend = StrForSend.Replace(")", "");

            mgduser shifrovatel = new mgduser();
            // The joined string is passed through mgduser.codirovaka, and that result, not the
            // plain text, is what gets posted.
            StrForSend = shifrovatel.codirovaka(StrForSend); //закодирована стр.

            SubmitData(StrForSend, ref otvet, URL_FOR_REG);
        }
        //--------------------------------------------
        public void SendServer_WORK(string hwclass, string syntax, ref string otvet, ref string Hash, string[] data)
        {
            string id = Gener_ID(hwclass, syntax);
            Hash = id;
            otvet = "";
            // data needs at least five elements. Fields are joined as they are, with no pipe or
            // parenthesis removal and no codirovaka step, in the order data0, data1, id, data2,
            // data3, data4.
            string StrForSend = data[0] + "|" + data[1] + "|" + id + "|" + data[2] + "|" + data[3] + "|" + data[4];

            SubmitData(StrForSend, ref otvet, URL_FOR_WORK);
        }

        public void SendServer_2020(string hwclass, string syntax, ref string otvet, ref string Hash) //запрос 2020
        {
            string id = Gener_ID(hwclass, syntax);
            Hash = id;
            otvet = "";
            if (id == "")
                return;
            string type = "prf";
            SubmitData_01(id, type, ref otvet, URL_OLD_SRV);
        }
        //--------------------------------------------
        public void GetComponent(string hwclass, string syntax, ref string otvet)
        {

            bool timetest = DateTime.Now < psm_Global.psm_Vars.NEXT_QUERY;
            TimeSpan delta_mints;
            if (!timetest)
            {
                delta_mints = new TimeSpan(0, 1, 0); //на 1 минуту
                // From NEXT_QUERY until one minute after it, the stored OLD_OTVET is returned
                // without a request. For example, with NEXT_QUERY at 10:00, a call at 10:00:30
                // gets the stored reply, while calls at 09:59 or 10:02 continue.
                if (DateTime.Now < psm_Global.psm_Vars.NEXT_QUERY + delta_mints)
                {
                    otvet = psm_Global.psm_Vars.OLD_OTVET;
                    return;
                }
            }

            string Hash = Gener_ID(hwclass, syntax);
            otvet = "";
            if (Hash == "")
                return;

            // When SERVER_VER() is true, otvet becomes the server's reply. Otherwise no request is
            // made and otvet is the bare hash.
            if (psm_Global.psm_Vars.SERVER_VER())
            {
                string type = "prf";
                SubmitData_01(Hash, type, ref otvet, URL_OLD_SRV);
                return;
            }
            else
                otvet = Hash;

        }

        /// <summary>
        /// Returns the stack address of the method's own copy of a, cast to int. The value of a
        /// plays no part.
        /// </summary>
        public unsafe int get_address(int a)
        {
            int* c;
            c = (&a);
            int q = (int)c;
            return q;
        }


        public string Gener_ID(string hwclass, string syntax)
        {
            try
            {
                // hwclass must consist only of word characters, because it is concatenated
                // straight into the WQL query; null or "Win32_BIOS; x" gives "". syntax is not
                // checked and is used as a property name.
                if (hwclass == null || !Regex.IsMatch(hwclass, @"^\w+$"))
                    return "";
                string osInfo = "";
                ManagementObjectSearcher mos = new ManagementObjectSearcher(@"root\CIMV2", "SELECT * FROM " + hwclass);

                // With several instances, only the last one's value survives. With none, osInfo
                // stays empty and the hash covers the machine name alone.
                foreach (ManagementObject mo in mos.Get())
                {
                    osInfo = Convert.ToString(mo[syntax]);
                }
                // Any WMI failure, such as an unknown class or property, lands in the catch and
                // returns "", which callers treat as failure.
                osInfo = osInfo + Environment.MachineName.ToString();
                return this.GetMD5Hash(osInfo);
            }
            catch { return ""; }
        }

        #region Не привязанный код
        //----------------------------------
        // Hash an input string and return the hash as
        // a 32 character hexadecimal string.

        private string GetMD5Hash(string input)
        {
            // Create a new instance of the MD5CryptoServiceProvider object.
            MD5CryptoServiceProvider md5Hasher = new MD5CryptoServiceProvider();

            // Convert the input string to a byte array and compute the hash.
            byte[] data = md5Hasher.ComputeHash(Encoding.UTF8.GetBytes(input));

            // Create a new Stringbuilder to collect the bytes
            // and create a string.
            StringBuilder sBuilder = new StringBuilder();

            // Loop through each byte of the hashed data 
            // and format each one as a hexadecimal string.
            for (int i = 0; i < data.Length; i++)
            {
                // Each byte is formatted as two lowercase hex digits and then uppercased, so 0x3f
                // becomes "3F" and the 16-byte hash gives 32 characters.
                sBuilder.Append(data[i].ToString("x2").ToUpper());
            }

            // Return the hexadecimal string.
            return sBuilder.ToString();
        }

        //отправка информации на сервер
        protected void SubmitData(string dataBuffer, ref string otvet, string ZAPROS)
        {
            try
            {
                ASCIIEncoding encoding = new ASCIIEncoding();
                // dataBuffer is not URL-encoded, so any '&', '=' or '+' in it is read by the
                // server as form syntax. ASCIIEncoding turns non-ASCII characters into '?'.
                string str = "name=" + dataBuffer;
                byte[] buffer2 = encoding.GetBytes(str);
                WebRequest request = WebRequest.Create(ZAPROS);
                request.Method = "POST";
                request.ContentType = "application/x-www-form-urlencoded";
                request.ContentLength = buffer2.Length;
                Stream requestStream = request.GetRequestStream();
                requestStream.Write(buffer2, 0, buffer2.Length);
                requestStream.Close();
                WebResponse response = request.GetResponse();
                requestStream = response.GetResponseStream();
                StreamReader reader = new StreamReader(requestStream);
                otvet = reader.ReadToEnd();
                reader.Close();
                requestStream.Close();
            }
            catch
            {
                // "333" is written on any exception, including network errors and HTTP error
                // statuses, which GetResponse raises as WebException. A real server reply of "333"
                // looks the same to callers.
                otvet = "333";
            }
        }

        //отправка информации на сервер для версии 2020
        protected void SubmitData_01(string dataBuffer, string type, ref string otvet, string ZAPROS)
        {
            try
            {
                ASCIIEncoding encoding = new ASCIIEncoding();
                // This is the same post as SubmitData with an extra type field, for example
                // name=<hash>&type=prf.
                string str = "name=" + dataBuffer + "&type=" + type;
                byte[] buffer2 = encoding.GetBytes(str);
                WebRequest request = WebRequest.Create(ZAPROS);
                request.Method = "POST";
                request.ContentType = "application/x-www-form-urlencoded";
                request.ContentLength = buffer2.Length;
                Stream requestStream = request.GetRequestStream();
                requestStream.Write(buffer2, 0, buffer2.Length);
                requestStream.Close();
                WebResponse response = request.GetResponse();
                requestStream = response.GetResponseStream();
                StreamReader reader = new StreamReader(requestStream);
                otvet = reader.ReadToEnd();
                reader.Close();
                requestStream.Close();
            }
            catch
            {
                otvet = "333";
            }
        }


        #endregion
    }
}
