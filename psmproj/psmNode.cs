/*
 * A graph node fixed at a picket position, carrying its connection list and measuring flat
 * distance to another picket.
 */
using obmevel.psm_knl.psm_Kernel;
using psm_atm.obmevel;
using System;

namespace psm_proj
{
    public class psmNode
    {
        public piket pos;
        public CnnList Conns;
        public psmNetWork nwInner;
        public psmElement StartElem;
        public psmNode(piket pos)
        {
            this.pos = pos;
            this.Conns = new CnnList();
        }
        public double CurrDist(piket pos)
        {
            // Uses only x and y: a node at (0,0) and a picket at (3,4) give 5.
            return Math.Sqrt((pos.x - this.pos.x) * (pos.x - this.pos.x) +
                             (pos.y - this.pos.y) * (pos.y - this.pos.y));
        }
    }
}
