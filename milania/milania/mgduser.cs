using System;
using System.IO;
using System.Text;
using obmevel.psm_knl;

namespace milania
{
    /// <summary>
    /// The user side of the network licence: builds the user's buffer (open id, password, machine
    /// and organisation) and sends it to the licence server named by the LIC_SERVER setting.
    /// Replies are "|"-separated: operation type, information, base flag, days left, open mode.
    /// A request that fails gives operation type "333" and no open mode.
    /// </summary>
    public class mgduser : mgdlc
    {
        /// <summary>
        /// The text as it is sent in a request: its UTF-8 bytes in Base64.
        /// </summary>
        public string codirovaka(string s)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(s));
        }

        string buffer(string id, string psw, bool withHardware, string orgId)
        {
            string hw = withHardware ? Gener_ID("Win32_Processor", "ProcessorId") : "";
            return codirovaka(id + "|" + psw + "|" + hw + "|" + orgId + "|" + Environment.MachineName);
        }

        /// <summary>
        /// The buffer of the user of this start (psm_Vars.USER_OPEN_ID, USER_PSW); withHardware
        /// adds this machine's processor id.
        /// </summary>
        public string GetBuffer_2021_09_20_WORK(bool withHardware, string orgId)
        {
            return buffer(psm_Global.psm_Vars.USER_OPEN_ID, psm_Global.psm_Vars.USER_PSW, withHardware, orgId);
        }

        /// <summary>
        /// The buffer of the user kept in psm_open.dll beside the program: "NO_FILE" without that
        /// file, "DEF_DATA" when it holds the stand-in id "-1" or too little, "NO_MATHER" when the
        /// machine's board gives no serial number.
        /// </summary>
        public string GetBufferFromFile()
        {
            string file = psm_function_system.GetAppPath() + "\\psm_open.dll";
            if (!File.Exists(file)) return "NO_FILE";
            string[] lines = File.ReadAllLines(file);
            if (lines.Length < 2 || lines[0] == "-1") return "DEF_DATA";
            if (Gener_ID("Win32_BaseBoard", "SerialNumber") == "") return "NO_MATHER";
            return buffer(lines[0], lines[1], true, psm_Global.psm_Vars.OrgID_FORMAT);
        }

        /// <summary>
        /// Sends the buffer for the given mode and splits the reply into its fields. Without a
        /// reply opType is "333", info says so and openMode stays empty.
        /// </summary>
        public void SendUserInfo(string buf, ref string opType, ref string info, ref bool isBase, ref int days, string mode, ref string openMode)
        {
            string otvet = "";
            SubmitData_01(buf, mode, ref otvet, URL_FOR_WORK);
            string[] arr = otvet.Split('|');
            if (otvet == "333" || arr.Length < 5)
            {
                opType = "333";
                info = "Сервер Профиль не отвечает." + Environment.NewLine + "Проверьте подключене к сети Интернет.";
                openMode = "";
                return;
            }
            opType = arr[0];
            info = arr[1];
            isBase = arr[2] == "1";
            int.TryParse(arr[3], out days);
            openMode = arr[4];
        }

        /// <summary>
        /// Sends a query text and gives the server's reply, "333" when there is none.
        /// </summary>
        public void SEND_TO_SERVER(string text, ref string otvet)
        {
            SubmitData(codirovaka(text), ref otvet, URL_OLD_SRV);
        }
    }
}
