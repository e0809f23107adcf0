/*
 * Pairs a Trassa with a list of pos_Uchastok intervals, both left at defaults.
 */
using System.Collections.Generic;
namespace milania
{
    internal class psm_pos
    {
        public obmevel.psm_knl.psm_Kernel.Trassa trs;
        public List<pos_Uchastok> intervals;
        public psm_pos(obmevel.psm_knl.psm_Kernel.Trassa trs)
        {

        }
    }
}
