/*
 * Inner network for one node, rooted at RootNode. GetElems gathers each node's start element and
 * all edge elements; FindElem returns the element nearest to a position within 0.5 plan units, and
 * findConnector the nearest free connector within 0.3 units.
 */
using obmevel.psm_knl.psm_Kernel;
using psm_atm.obmevel;
using System.Collections.Generic;

namespace psm_proj
{
    //Сеть для отображения 1 узла внутренних труб
    public class psmNetWork
    {
        public List<psmEdge> axis;
        public List<psmNode> nodes;
        public psmNode RootNode;

        public psmNetWork(psmNode root)
        {
            RootNode = root;
        }

        /// <summary>
        /// Needs nodes and axis to be assigned, since the constructor leaves both null.
        /// </summary>
        List<psmElement> GetElems()
        {
            List<psmElement> els = new List<psmElement>();
            foreach (var n in nodes)
            {
                els.Add(n.StartElem);
                foreach (var e in axis)
                    els.AddRange(e.elems);
            }

            return els;
        }

        psmElement FindElem(piket pos)
        {
            List<psmElement> all = GetElems();
            double r = 0.5;
            List <psmElement> el = all.FindAll(x => x.CurrDist(pos) < r);

            if (el == null || el.Count == 0) return null;

            if (el.Count == 1) return el[0];
            
            // Only a strictly smaller distance replaces the pick, so a tie keeps the earlier
            // element.
            double d = double.MaxValue;//какой с близжайшего расстояния
            psmElement e = el[0];
            foreach (var x in el)
                if (x.CurrDist(pos) < d) { e = x; d = x.CurrDist(pos); }

            return e;
        }



        psmElement findConnector(piket pos)//место для подключения
        {
            List<psmElement> all = GetElems();
            List<psmElement> res;
            double r = 0.3;

            foreach (var el in all)
            {
                // The search stops at the first element with any match in range, even if a later
                // element has a closer connector.
                res = el.cnns.FindAll(x => x.CurrDist(pos) < r && x.free);

                if (res == null || res.Count == 0) continue;

                if (res.Count == 1) return res[0];

                psmElement e = res[0];
                double d = double.MaxValue;
                foreach (var x in res)
                    if (x.CurrDist(pos) < d) { e = x; d = x.CurrDist(pos); }

                return e;

            }

            return null;
        }

    }
}
