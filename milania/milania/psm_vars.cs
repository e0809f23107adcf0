/*
 * Holds process-wide shared state: the codes and display names of the existing and designed
 * groups, a root folder, one Groupe_Povs per group, two land name lists and references to two
 * forms. GPClear empties a group in place so the same instance stays usable.
 */
using System;
using System.Collections.Generic;

namespace milania
{
    public static class psm_vars
    {
        public const string F_BLK = "exst";
        public const string F_RED = "plan";
        public const string F_RED_NAME = "Проектируемая";
        public const string F_BLK_NAME = "Существующая";
        public static string ROOT_FOLDER = "";
        public static Groupe_Povs Pov_Blk = new Groupe_Povs(1);
        public static Groupe_Povs Pov_Red = new Groupe_Povs(2);
        public static List<string> LandListBlk = new List<string>();
        public static List<string> LandListRed = new List<string>();

        public static FrmQParam fQ;
        public static FrmRefWork frmWA;
        public static void GPClear(Groupe_Povs gp)
        {

            // Inner lists are cleared before their parents, walking from the last index down.
            for (int i = gp.Sources.Count - 1; i >= 0; i--)
            {
                for (int pc = gp.Sources[i].Povs.Count - 1; pc >= 0; pc--)
                {
                    gp.Sources[i].Povs[pc].trgs.Clear();
                    gp.Sources[i].Povs[pc].piks.Clear();
                }
                gp.Sources[i].Povs.Clear();
            }
            gp.Sources.Clear();

            // Waits for finalizers and forces a full collection after the references are dropped.
            GC.WaitForPendingFinalizers();
            GC.Collect();

        }

    }
}
