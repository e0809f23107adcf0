/*
 * A Node is a point where flow segments meet. GetInput links every Potok ending at that point as
 * an input and sets its n2. GetOutput links the one Potok starting there as the output and sets
 * its n1. Potok and Shema_VDS later walk these links.
 */
using System.Collections.Generic;
using obmevel.psm_knl.psm_Kernel;
using psm_atm.obmevel;
using obmevel.psm_knl.psm_Global;

namespace milania
{
    //Узел
    public class Node
    {
        public point2d pos;
        public List<Potok> input;
        public Potok output;
        public Node(point2d pos)
        {
            this.pos = pos; input = new List<Potok>();
        }
        public void GetInput(List<Potok> potkiks)
        {
            foreach (Potok p in potkiks)
            {
                // The matching segment gets this node as n2, so this must run before code that
                // follows n2.
                if (pos.isEqual(p.end, 4))
                {
                    p.n2 = this; input.Add(p);
                }
            }
        }
        //истину если есть развлиение
        public int GetOutput(List<Potok> potkiks)
        {
            List<Potok> outputs = potkiks.FindAll(x => x.start.isEqual(pos, 4));
            // Two or more leaving segments return whyBreak.error and link nothing; none is also
            // returned when no segment leaves, and output then stays null.
            if (outputs.Count > 1)
            {
                return (int)whyBreak.error;
            }
            if (outputs.Count == 1)
            {
                outputs[0].n1 = this;
                this.output = outputs[0];
                return (int)whyBreak.none;
            }
            return (int)whyBreak.none;
        }

    }
    /// <summary>
    /// Why walking a flow network stops at a node: it does not, or it branches.
    /// </summary>
    public enum whyBreak { none, error }
}
