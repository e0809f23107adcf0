/*
 * Maps the fixed list of part names to integer codes and answers which part types may join a given
 * part under a given connection mode, using one hard-coded row per code. A part built from a name
 * looks up its code by exact match; SelectConnect then builds one probe part per listed name and
 * keeps the names that isConnent accepts. The name array and the rows in isConnent share one
 * column order, so both must change together. The derived types only add size and geometry fields.
 */
using System.Collections.Generic;

namespace milania
{
    public static class PPU_VARS
    {
        /// <summary>
        /// Array position is the part code, and each row in isConnent is indexed in this same
        /// order, so inserting or reordering names shifts every code and every table column.
        /// </summary>
        public static string[] STD_PPU_NAME = new string[] { "Труба", "Заглушка", "ТРОйник", "Отвод", "ПEреход", "ОБЧответвление", "ПАРответвление", "Кран", "Zэлемент" ,"ПЭлемент" };
    }

    public class ppu_any
    {
        string Name = null;
        public int code;
        int priorConnect = 0;

        ppu_pipe t1 = null;

        bool Zn_trb = false;
        bool Zn_izo = false;
        bool kab = false;
        bool mzi = false; // шаровая задвижка

        public ppu_any() { }
       
        /// <summary>
        /// A name missing from the list yields code -1, and isConnent then rejects every pairing.
        /// The parameterless constructor leaves code at 0, so such an instance answers as the first
        /// listed type.
        /// </summary>
        public ppu_any(string name)
        {
            this.code = GetCodeByName(name);
            this.Name = name;
        }
        /// <summary>
        /// Linear, case-sensitive exact comparison that returns the first matching index, or -1
        /// when nothing matches, including a null name.
        /// </summary>
        int GetCodeByName(string Name)
        {
            int res = -1;
            for (int i = 0; i < PPU_VARS.STD_PPU_NAME.Length; i++)
            {
                if (Name == PPU_VARS.STD_PPU_NAME[i])
                {
                    return i;
                }
            }
            return res;
        }

        /// <summary>
        /// For example, a code-0 part asked for Level 1 returns the names at indexes 0, 1, 3, 4, 5
        /// and 7, because those are the 1 entries in its row.
        /// </summary>
        public List<string> SelectConnect(int Level)
        {
            List<ppu_any> ppus = new List<ppu_any>();
            foreach (string ss in PPU_VARS.STD_PPU_NAME)
            {
                ppus.Add(new ppu_any(ss));
            }

            List<string> res = new List<string>();
            foreach (ppu_any pp in ppus)
            {
                if (this.isConnent(pp.code, Level))
                {
                    res.Add(pp.Name);
                }
            }
            return res;
        }

        // режим = 0 (фланцевое), 1- сварное, 2- разное
        // Труба  Заглушка     ТРОйник        Отвод    ПEреход     ОБЧответвление      ПАРответвление       Кран       Zэлемент     ПЭлемент
        public bool isConnent(int cntCode, int LevelConnect)
        {

            // Codes 5 and 6 share a row, and every code above 7 shares the last one, so codes 8
            // and 9 behave alike.
            int[] a = null;
            if (this.code == 0)
            {
                int[] res = {1, 1, 2, 1, 1, 1, 2, 1, 2, 2 };
                a = res;
            }
            if (this.code == 1)
            {
                int[] res = { 1, 0, 2, 2, 2, 1, 1, 1, 2, 2 };
                a = res;
            }
            if (this.code == 2)
            {
                int[] res = { 1, 1, 1, 2, 1, 1, 1, 1, 2, 2 };
                a = res;
            }
            if (this.code == 3)
            {
                int[] res = { 1, 1, 2, 1, 1, 1, 1, 1, 2, 2 };
                a = res;
            }
             if (this.code == 4)
            {
                int[] res = { 1, 2, 1, 1, 0, 2, 2, 2, 2, 2 };
                a = res;
            }
            if (this.code == 5 || this.code == 6)
            {
                int[] res = { 1, 1, 1, 1, 2, 0, 0, 1, 2, 2 };
                a = res;
            }
            if (this.code == 7)
            {
                int[] res = { 1, 1, 1, 1, 2, 1, 1, 2, 2, 2 };
                a = res;
            }
            if (this.code > 7)
            {
                int[] res = { 1, 2, 2, 2, 1, 2, 2, 1, 2, 2 };
                a = res;
            }
            if (a == null) return false;
            // The loop amounts to checking a[cntCode] == LevelConnect; a cntCode outside 0..9
            // finds no index and returns false. For instance, code 0 with cntCode 2 is true for
            // Level 2 and false for Level 1.
            for (int i = 0; i < a.Length; i++)
            {
                if (cntCode == i && LevelConnect == a[i]) 
                {
                    return true; 
                }
            }
            return false;
        }
    }

   
    class ppu_otvod : ppu_any
    {
        public int angel;
        public int udlin;
    }

    class ppu_contr : ppu_any
    {
        ppu_pipe t2;
    }

    class ppu_pipe
    {
        public int dtr;
        public int wtr; // толщина стеnki
        public int diz;
        public int len;
    }
}
