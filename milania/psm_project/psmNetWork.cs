/*
 * Keeps the nodes and edges of a network around a root node and searches their elements by plan
 * distance. GetElems gathers each node's start element together with the edges' elements. FindElem
 * returns the nearest of those within 0.5 of a position, and findConnector returns a nearby free
 * connector, looking element by element.
 */
using obmevel.psm_knl;
using System.Collections.Generic;

namespace psm_project
{
    public class psmNetWork
    {
        public List<psmEdge> axis;
        public List<psmNode> nodes;
        public psmNode RootNode;
        public psmNetWork(psmNode root)
        {
            RootNode = root;
        }
        private List<psmElement> GetElems()
        {
            List<psmElement> res = new List<psmElement>();
            foreach (psmNode n in nodes)
            {
                res.Add(n.StartElem);
                foreach (psmEdge e in axis)
                {
                    res.AddRange(e.elems);
                }
            }
            return res;
        }
        /// <summary>
        /// Returns null when no element is closer than 0.5. Ties keep the earlier element because
        /// the comparison is strict: for distances 0.2, 0.1 and 0.1 the second element wins.
        /// </summary>
        private psmElement FindElem(psm_Kernel.piket pos)
        {
            List<psmElement> elems = GetElems();
            double dst = 0.5;
            List<psmElement> tmp = elems.FindAll(x => x.CurrDist(pos) < dst);
            if (tmp == null || tmp.Count == 0) return null;
            if (tmp.Count == 1) return tmp[0];
            double mindist = double.MaxValue;
            psmElement fElem = tmp[0];
            foreach (psmElement e in tmp)
            {
                if (e.CurrDist(pos) < mindist)
                {
                    mindist = e.CurrDist(pos);
                    fElem = e;
                }

            }
            return fElem;
        }
        private psmElement findConnector(psm_Kernel.piket pos)
        {
            List<psmElement> elems = GetElems();
            double dst = 0.3;
            foreach (psmElement e in elems)
            {
                // The first element, in GetElems order, that has any free connector closer than
                // 0.3 decides the result, so a nearer connector on a later element is never
                // reached; within that element the nearest connector is returned.
                List<psmElement> tmp = e.cnns.FindAll(x => x.CurrDist(pos) < dst && x.free);
                if (tmp == null) return null;
                if (tmp.Count == 0) continue;
                if (tmp.Count == 1) return tmp[0];
                double mindist = double.MaxValue;
                psmElement fConn = tmp[0];
                foreach (psmElement cnn in tmp)
                {
                    if (cnn.CurrDist(pos) < mindist)
                    {
                        mindist = cnn.CurrDist(pos);
                        fConn = cnn;
                    }
                }
                return fConn;
            }
            return null;
        }
    }
}
