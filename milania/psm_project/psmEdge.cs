/*
 * An edge is a list of network elements, created empty on construction.
 */
using System.Collections.Generic;

namespace psm_project
{
    public class psmEdge
    {
        public psmEdge()
        {
            elems = new List<psmElement>();
        }
        public List<psmElement> elems;
    }
}
