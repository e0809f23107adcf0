/*
 * Defines a network node with a position, its connected communications and an optional inner
 * network, plus a list that skips communications repeating a plan segment it already holds.
 */
using System;
using System.Collections.Generic;
using obmevel.psm_knl;

namespace psm_project
{
    public class CnnList : List<psm_Kernel.Communic>
    {
        /// <summary>
        /// Two communications count as the same when both ends of their plan segments, the point
        /// and its base, match exactly in x and y; a reversed segment counts as different.
        /// </summary>
        public void cAdd(psm_Kernel.Communic c)
        {
            if (Count!=0)
            {
                psm_Kernel.piket c_plna = c.AXE.PlanSegment;
                psm_Kernel.Communic ff = this.Find(x=>x.AXE.PlanSegment.x == c_plna.x && x.AXE.PlanSegment.y == c_plna.y && x.AXE.PlanSegment.GetBase().x == c_plna.GetBase().x 
                && x.AXE.PlanSegment.GetBase().y == c_plna.GetBase().y);
               
                if (ff == null)
                {

                    Add(c);
                }
            }
            else
            {
                Add(c);
            }
        }
    }
    public class psmNode
    {
        public psm_Kernel.piket pos;
        public CnnList Conns;
        public psmNetWork nwInner;
        public psmElement StartElem;
        public psmNode(psm_Kernel.piket pos)
        {
            this.pos = pos;
            Conns = new CnnList();
        }
        /// <summary>
        /// Plan distance only, heights ignored: from (0,0) to (3,4) it is 5.
        /// </summary>
        public double CurrDist(psm_Kernel.piket pos)
        {
            return Math.Sqrt((pos.x - this.pos.x) * (pos.x - this.pos.x) + (pos.y - this.pos.y) * (pos.y - this.pos.y));
        }
    }
}
