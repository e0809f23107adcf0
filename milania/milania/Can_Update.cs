/*
 * Reports this machine and product to a licence server as an update check. CanUpdate builds a
 * pipe-separated record from the processor ID read through WMI, the machine name, the organisation
 * id, the last-update value, the CAD system name and the program version. request then
 * Base64-encodes that record, reverses its first 20 characters and posts it over HTTP. The
 * server's reply comes back as a string, or an empty string on any failure.
 */
using System;
using System.Management;
using System.Linq;
using System.Text;
using System.Net;
using System.IO;
using System.Windows.Forms;

namespace milania
{
    public static class Can_Update
    {
        public enum CAD_SYS
        {
            ACAD, NCAD, ZWCAD, GSTRCAD, BRKSCAD, PROFIL
        }

        /// <summary>
        /// The CAD_SYSTEM enum contributes its member name, such as "ZWCAD", as the fifth field of
        /// the record.
        /// </summary>
        public static string CanUpdate(CAD_SYS CAD_SYSTEM, string idOrg, string ProgVer, string LastUpdate)
        {

            string hardwareInfo = "";
            hardwareInfo = GetComponent("Win32_Processor", "ProcessorId");

            var DMN = obmevel.psm_knl.psm_Global.psm_Vars.psmSettings.LIC_SERVER + "/updata/index.php";
            var CompName = System.Environment.MachineName.ToString();
            // The field order sets what the server receives, so changing it changes the posted
            // value.
            string Version = hardwareInfo + "|" + CompName + "|" + idOrg +"|" + LastUpdate + "|" + CAD_SYSTEM.ToString() + "|" + ProgVer;

            return request(Version, DMN);
        }

        /// <summary>
        /// Any exception, including network errors or an encoded record shorter than 20 characters
        /// making Substring throw, is swallowed and yields an empty string.
        /// </summary>
        public static string request(string str, string dmn)
        {
            string responseFromServer = "";
            try
            {
                string HashString = GetHash(str);
                int halfNum = 20;
                // If the encoded text is "ABCDEFGHIJKLMNOPQRSTUVWX", the first 20 characters
                // become "TSRQPONMLKJIHGFEDCBA" and "UVWX" stays as is.
                string upString = HashString.Substring(0, halfNum);
                string lowerHash = HashString.Substring(halfNum, HashString.Length - halfNum);
                string revertUpString = ReverseString(upString);
                string superString = revertUpString + lowerHash;

                System.Text.UTF8Encoding encoding = new System.Text.UTF8Encoding();

                string postData = "ver=" + superString;
                byte[] data = encoding.GetBytes(postData);

                // Set the Method property of the request to POST.
                WebRequest request = WebRequest.Create("http://" + dmn);
                request.Method = "POST";
                // Set the ContentType property of the WebRequest.
                request.ContentType = "application/x-www-form-urlencoded";
                // Set the ContentLength property of the WebRequest.
                request.ContentLength = data.Length;

                // Get the request stream.
                Stream dataStream = request.GetRequestStream();
                // Write the data to the request stream.
                dataStream.Write(data, 0, data.Length);
                // Close the Stream object.
                dataStream.Close();

                // Get the response.
                WebResponse response = request.GetResponse();
                // Get the stream containing content returned by the server.
                dataStream = response.GetResponseStream();
                // Open the stream using a StreamReader for easy access.
                StreamReader reader = new StreamReader(dataStream);
                // Read the content.
                responseFromServer = reader.ReadToEnd();
                // Clean up the streams.
                reader.Close();
                dataStream.Close();
            }
            catch (Exception)
            {
            }

            return responseFromServer;

        }

        public static string GetComponent(string hwclass, string syntax)
        {
            string strComponentResults = "";
            // Only letters, digits and underscores are let into the query text, so an empty or
            // other class name returns an empty string without querying.
            if (string.IsNullOrEmpty(hwclass) || !hwclass.All(ch => char.IsLetterOrDigit(ch) || ch == '_'))
                return strComponentResults;

            ManagementObjectSearcher mos = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM " + hwclass);

            foreach (ManagementObject mj in mos.Get())
            {
                // When several objects match, the value from the last one enumerated is kept; when
                // none match, the result stays empty.
                strComponentResults = System.Convert.ToString(mj[syntax]);
            }

            return strComponentResults;
        }


        /// <summary>
        /// Reverses by UTF-16 char, so "abc" gives "cba".
        /// </summary>
        public static string ReverseString(string str)
        {
            char[] charArray = str.ToCharArray();

            System.Array.Reverse(charArray);

            return new string(charArray);
        }

        /// <summary>
        /// Returns the Base64 form of the UTF-8 bytes, which can be decoded back to the input.
        /// </summary>
        public static string GetHash(string name)
        {
            byte[] code = System.Text.Encoding.UTF8.GetBytes(name);
            string result = Convert.ToBase64String(code);
            return result;
        }

    }
}
