/*
 * An edge holding child elements; the constructor gives it an empty list.
 */
using System.Collections.Generic;

namespace psm_proj
{
    //ребро с дочерними элементами
    public class psmEdge 
    {
        public List<psmElement> elems;

        public psmEdge()
        {
            elems = new List<psmElement>();
        }
    }
}
