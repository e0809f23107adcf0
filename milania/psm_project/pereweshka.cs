/*
 * Keeps a static element list, filled once by DataBase.Load, and looks up a scheme node near a
 * position. Load builds one psmFlanec at piket (0,0) using the given d and fixed sizes. FindElem
 * picks the first node in Shema.nodes whose CurrDist to pos is below 0.2.
 */
using System.Collections.Generic;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.GraphicsInterface;
using obmevel.psm_knl;
using obmevel;
using milania;
using psm;

namespace psm_project
{
    public static class DataBase
    {
        public static List<psmElement> elems;
        public static bool IsLoad = false;


        public static void Load(int d)
        {
            // After the first load, later calls return early, so a different d passed later is
            // ignored.
            if (IsLoad) return;
            elems = new List<psmElement>();

            int lenFitings = 400;
            int dLot = 50;
            {
                psmFlanec fl = new psmFlanec(new psm_Kernel.piket(0, 0), dLot, d, lenFitings);
                elems.Add(fl);
            }
            IsLoad = true;




        }



    }


    public static class Meneger
    {

        public enum eType
        {
            Патрубок,
            Тройник,
            Подставка,
            Фланец
        }


        public static void COMM_ADD_ELEM(psm_Kernel.piket pos)
        {

            FindElem(pos);



        }

        public static psmElement FindElem(psm_Kernel.piket pos)
        {
            double r = 0.2;
            // List.Find returns the first node in list order within the 0.2 tolerance, or null if
            // none is that close.
            psmNode Nd = Shema.nodes.Find(x => x.CurrDist(pos) < r);
            if (Nd != null)
            {

                var e1 = Nd.StartElem;
                if (e1 == null)
                {
                    int cnt = Nd.Conns.Count;
                    int stoo = Nd.Conns.Count;
                    int stoo2 = Nd.Conns.Count;
                }
            }

            return null;
        }
    }
}
