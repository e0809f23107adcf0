/*
 * Program-wide static state, shared through static fields: two groups of items with matching land
 * lists, form references, and GPClear, which empties a group from the innermost lists outward.
 */
using obmevel.psm_knl;
using System;
using System.Collections.Generic;

namespace milania
{
    public static class psm_vars
    {
        public const string F_BLK = "exst", F_RED = "plan", F_RED_NAME = "Проектируемая", F_BLK_NAME = "Существующая";
        public static FrmQParam fQ;
        public static FrmRefWork frmWA;
        public static void GPClear(Groupe_Povs gp)
        {
            // Walks sources and items backward, clearing each item's trgs and piks before its Povs
            // list, then Sources.
            for (int i = gp.Sources.Count - 1; i >= 0; i--)
            {
                for (int j = gp.Sources[i].Povs.Count - 1; j >= 0; j--)
                {
                    gp.Sources[i].Povs[j].trgs.Clear(); gp.Sources[i].Povs[j].piks.Clear();
                }
                gp.Sources[i].Povs.Clear();
            }
            gp.Sources.Clear();
            // Blocks until queued finalizers finish, then forces a full collection.
            GC.WaitForPendingFinalizers(); GC.Collect();
        }

        public static string ROOT_FOLDER = ""; public static Groupe_Povs Pov_Blk = new Groupe_Povs(1), Pov_Red = new Groupe_Povs(2);
        public static List<string> LandListBlk = new List<string>(), LandListRed = new List<string>();
    }
}
