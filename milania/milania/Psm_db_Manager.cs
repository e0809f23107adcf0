/*
 * Keeps the construction database in Global.PS_DB_CS and mirrors it to psm_constr.xml in the
 * RESOURCES folder of the application work path, using XmlSerializer in both directions.
 */
using System;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using obmevel.psm_knl;

namespace milania
{
    public static class psm_db_Manager
    {
        public static string fileName()
        {
            string appFOlder = obmevel.psm_knl.psm_function_system.sys_GetAppPathWork(true);
            string res = appFOlder + @"\RESOURCES\";
            return res + "psm_constr.xml";
        }
        /// <summary>
        /// FileMode.Create replaces any existing file, which is written in the Windows-1251 code
        /// page.
        /// </summary>
        public static void save()
        {
            System.Xml.Serialization.XmlSerializer xsc =
                      new System.Xml.Serialization.XmlSerializer(typeof(psm_DataBase_contruction));
            using (var fs = new System.IO.FileStream(
                      fileName(), System.IO.FileMode.Create))
            {
                var tw = new XmlTextWriter(fs, System.Text.Encoding.GetEncoding(1251));
                xsc.Serialize(tw, Global.PS_DB_CS);
            }
        }
        /// <summary>
        /// OpenOrCreate leaves an empty file when none exists, which makes Deserialize throw. The
        /// catch then shows the error, keeps any database already loaded or makes an empty one, and
        /// still returns true, so false comes only from a null result.
        /// </summary>
        public static bool open()
        {
            bool res = false;
            try
            {
                var xs = new XmlSerializer(typeof(psm_DataBase_contruction));
                using (var fs = new System.IO.FileStream(
                          fileName(), System.IO.FileMode.OpenOrCreate))
                {
                    XmlTextReader tr = new XmlTextReader(fs);
                    tr.XmlResolver = null;
                    Global.PS_DB_CS = (psm_DataBase_contruction)xs.Deserialize(tr);
                    res = Global.PS_DB_CS != null;
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Ошибка 778 " + ex.Message);
                if (Global.PS_DB_CS == null)
                {
                    Global.PS_DB_CS = new psm_DataBase_contruction();
                }
                res = true;
            }

            return res;
        }
    }
}
