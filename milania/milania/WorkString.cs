/*
 * Tests a file name's extension by comparing the three characters after the last dot, ignoring
 * case.
 */
using System;

namespace milania
{
    public static class WorkString
    {

        public static bool FindExtentionFile(string s, string extention)
        {
            int i = s.Length - 1;
            while (i >= 0 && s[i] != '.') i--;
            if (i < 0) return false;
            try
            {
                // Fewer than three characters make Substring throw and return false; longer
                // extensions are cut, so "a.dwgx" matches "dwg".
                string ext = s.Substring(i + 1, 3);
                if (ext.ToUpper() == extention.ToUpper()) return true; else return false;
            }
            catch { return false; };
        }

    }
}
