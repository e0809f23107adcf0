/*
 * Detects whether the process runs in a remote desktop session through the user32 GetSystemMetrics
 * call, and uses that with Windows Forms screen bounds to decide whether a window's left
 * coordinate lies too far right, so that a default position should be used instead. It also builds
 * a working folder path from the executing assembly's directory, upper-cased, optionally cutting
 * out a fixed set of subfolder segments.
 */
using System;
using System.Runtime.InteropServices;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace milania
{
    public static class psm_sys
    {
        /// <summary>
        /// GetSystemMetrics returns nonzero for this index when the session is remote.
        /// </summary>
        public const int SM_REMOTESESSION = 0X1000;
        [DllImport("user32")]
        static extern int GetSystemMetrics(int sm);

        public static bool IsRemotSession()
        {
            bool rez;
            // Any exception from the native call, such as the library failing to load, is treated
            // as a local session.
            try
            {
                int ret = GetSystemMetrics(SM_REMOTESESSION);
                rez = (ret != 0);
            }
            catch
            {
                rez = false;
            }

            return rez;
        }

        /// <summary>
        /// получить положение левого края виртуального десктопа
        /// </summary>
        public static int getLeftVitualScreen()
        {
            int ret;
            // With a second monitor to the right, virtual right 3840 minus working right 1920
            // gives 1920; on one monitor both are 1920, the difference is 0, and the working
            // area's right edge is used instead.
            ret = SystemInformation.VirtualScreen.Right - SystemInformation.WorkingArea.Right;
            if (ret == 0) ret = SystemInformation.WorkingArea.Right;
            return ret;
        }

        /// <summary>
        /// оценка possition L окна загадывать ли *.dcl в окне по умолчанию
        /// </summary>
        public static bool isSetDefPositionWin( int L, int offset)
        {

            if (milania.psm_sys.IsRemotSession())
            {
                // With a threshold of 1920 and offset 50, L = 1900 gives 1900 > 1870, so true.
                return L > milania.psm_sys.getLeftVitualScreen() - offset;
            }
            else
            {
                return L > SystemInformation.WorkingArea.Right - offset;
            }
        }

        public static string _sys_GetAppPathWork(bool ReplText)
        {
            string sAsbPath = Assembly.GetExecutingAssembly().Location;
            // Upper-casing lets the upper-case patterns below match whatever case the path had;
            // the result is upper-case even when ReplText is false.
            string sFileName = System.IO.Path.GetDirectoryName(sAsbPath).ToUpper();
            if (ReplText)
            {
                // Replace removes the segment anywhere it occurs, not only at the end, e.g.
                // C:\PROG\MLOCAL\AC becomes C:\PROG.
                sFileName = sFileName.Replace("\\MLOCAL\\AC", "");
                sFileName = sFileName.Replace("\\MREMOTE\\AC", "");

                sFileName = sFileName.Replace("\\MLOCAL\\OLD", "");
                sFileName = sFileName.Replace("\\MREMOTE\\OLD", "");

                sFileName = sFileName.Replace("\\MLOCAL\\ZW", "");
                sFileName = sFileName.Replace("\\MREMOTE\\ZW", "");


                sFileName = sFileName.Replace("\\MLOCAL\\BC", "");
                sFileName = sFileName.Replace("\\MREMOTE\\BC", "");


                sFileName = sFileName.Replace("\\MLOCAL\\NC", "");
                sFileName = sFileName.Replace("\\MREMOTE\\NC", "");

                sFileName = sFileName.Replace("\\MLOCAL\\GS", "");
                sFileName = sFileName.Replace("\\MREMOTE\\GS", "");
            }
            return sFileName;
        }
    }
}
