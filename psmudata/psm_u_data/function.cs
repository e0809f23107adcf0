/*
 * Loads the current user's license record from a binary file into the static CurrentUser, for the
 * other helpers to read. The record is an Int32 number followed by length-prefixed strings, each
 * character stored as an Int32, which is the layout psm_user_lic.WriteStr produces.
 * GET_CURRENT_USER prefers the copy under RESOURCES in the application folder. LOAD_TYPECOMM and
 * LOAD_USER_ID only read what was loaded.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Runtime.CompilerServices;

namespace psm_u_data
{
    public static class function
    {
        public static psm_user_lic CurrentUser;


        /// <summary>
        /// Returns "" when the length cannot be read, which marks the end of the file. A length of
        /// 0 also gives "". Running out of data partway through a string throws to the caller.
        /// </summary>
        public static string Readstr(BinaryReader br)
        {
            string s = "";
            int len = 0;
            try 
            {
                len = br.ReadInt32();
            }
            catch
            {
                return "";
            }
              for (int i = 0; i < len; i++)
              {
                int j = br.ReadInt32();
                s += Convert.ToChar(j);

              }
            return s;
        }


        /// <summary>
        /// Reads the number, opf, name and license type, then typecomm entries until an empty
        /// string or the end of the file. An empty entry therefore ends the list. Any failure
        /// returns false.
        /// </summary>
        public static bool open(string fileName, ref psm_user_lic use)
        {
            bool b = false;
            try
            {
                using (BinaryReader binReader = new
                      BinaryReader(File.Open(fileName, FileMode.Open)))
                {
                    int lic = binReader.ReadInt32();
                    string opf = Readstr(binReader);

                    string name = Readstr(binReader);
                    string typelic = Readstr(binReader);

                    use = new psm_user_lic(lic, opf, name, typelic);

                    use.typecomm = new List<string>();

                    while (true)
                    {
                        string ss = Readstr(binReader);
                        if (ss != "") use.typecomm.Add(ss.Trim());
                        else { break; }
                    }
                };

                b = true;
            }
            catch { b = false; };

            return b;
        }


        //_sys_GetAppPathWork
        public static string _sys_GetAppPathWork(bool ReplText)
        {
            string dir = System.Reflection.Assembly.GetExecutingAssembly().Location;
            string s = System.IO.Path.GetDirectoryName(dir).ToUpper();
            if (ReplText)
            {
                s = s.Replace("\\MLOCAL\\AC", "");
                s = s.Replace("\\MREMOTE\\AC", "");

                s = s.Replace("\\MLOCAL\\OLD", "");
                s = s.Replace("\\MREMOTE\\OLD", "");

                s = s.Replace("\\MLOCAL\\ZW", "");
                s = s.Replace("\\MREMOTE\\ZW", "");


                s = s.Replace("\\MLOCAL\\BC", "");
                s = s.Replace("\\MREMOTE\\BC", "");

                s = s.Replace("\\MLOCAL\\NC", "");
                s = s.Replace("\\MREMOTE\\NC", "");

                s = s.Replace("\\MLOCAL\\GS", "");
                s = s.Replace("\\MREMOTE\\GS", "");
            }
            return s;
        }

        /// <summary>
        /// The result of open is ignored. If the file cannot be opened, CurrentUser keeps its
        /// previous value.
        /// </summary>
        public static void GET_CURRENT_USER(string fn)
        {

            string newpath = _sys_GetAppPathWork(true) + "\\RESOURCES\\psm_ui.dll";

            if (File.Exists(newpath))
                open(newpath, ref CurrentUser);
            else open(fn, ref CurrentUser);        
        }

        /// <summary>
        /// Appends to the list without clearing it. The placeholder is added even when no user is
        /// loaded.
        /// </summary>
        public static void LOAD_TYPECOMM(ref List<string> str, bool withResetDefault)
        {
            if (withResetDefault) 
                str.Add("(не установлен)");
                if (CurrentUser == null) return;
            foreach (string s in CurrentUser.typecomm)
                str.Add(s);
        }

        /// <summary>
        /// номер текущего пользователя
        /// </summary>
        public static int LOAD_USER_ID()
        {
            // Returns -1 when no user is loaded.
            if (CurrentUser == null) return -1;
            else return CurrentUser.lic;
        }


    }
}
