/*
 * Static catalogue of element templates that Load fills once, with one flange at the origin for
 * diameter d; later calls do nothing, so the first d wins.
 */
using obmevel.psm_knl.psm_Kernel;
using System.Collections.Generic;

namespace psm_proj
{
    public static class DataBase
    {
        public static List<psmElement> elems;
        public static bool IsLoad = false;
        public static void Load(int d)
        {
            if (IsLoad) return;
            elems = new List<psmElement>();
            int h = 400;
            int df = 50;

            // With this argument order, 50 becomes the length l and 400 the flange diameter df.
            psmFlanec pt = new psmFlanec(new piket(0, 0), df, d, h, 0);
            elems.Add(pt);
            IsLoad = true;
        }
    }
}
