/*
 * Lists the files directly inside a folder whose extension matches a given one, the way Autogrph
 * finds its dwg files.
 */
using System.Collections.Generic;

namespace milania
{
    public static class WorkFile
    {

        public static List<string> LoadListFile(string RootPath, string ext)
        {
            List<string> lstFile = null;
            //получить все файлы
            if (System.IO.Directory.Exists(RootPath))
            {
                string[] files = System.IO.Directory.GetFiles(RootPath);
                foreach (string f in files)
                    if (WorkString.FindExtentionFile(f, ext))
                    {
                        // The list is created on the first match, so a missing folder or no match
                        // returns null.
                        if (lstFile == null)
                        {
                            lstFile = new List<string>();
                        }
                        lstFile.Add(f);
                    }
            }
            return lstFile;
        }
    }
}
