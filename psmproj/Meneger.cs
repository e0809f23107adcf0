/*
 * Entry point for adding an element at a plan position, plus the element type enum. FindElem takes
 * the first node in Shema.nodes within 0.2 plan units and, when that node has no start element,
 * branches on whether two, three or four segments meet there.
 */
using obmevel.psm_knl.psm_Kernel;

namespace psm_proj
{
    public static class Meneger
    {
        public enum eType { Патрубок, Тройник, Подставка, Фланец };

        public static void COMM_ADD_ELEM(piket pos)
        {
            psmElement fel = FindElem(pos);
        }

        public static psmElement FindElem(piket pos)
        {
            double r = 0.2;
            // Shema.Calc must have run first, because nodes is null until then.
            psmNode n = Shema.nodes.Find(x => x.CurrDist(pos) < r);
            if (n != null)
            {
                
                psmElement ee = n.StartElem;
                if (ee == null)
                {
                    if (n.Conns.Count == 2)
                    {
                    }

                    if (n.Conns.Count == 3)
                    {
                    }

                    if (n.Conns.Count == 4)
                    {
                    }
                }

            }

            return null;
        }
    }
}
