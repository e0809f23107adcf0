/*
 * Finds trasses that can be joined end to end and merges a chosen one into another. LoadVariants
 * scans psm_Vars.PrTrasses and, for each trassa, stores a ConnectedTrassa holding that trassa and
 * the same-type trasses whose axes match its Lastbase. A caller then sets addt on a variant and
 * calls PlusTrassa. PlusTrassa extends the first trassa's polyline and axis with addt's vertices,
 * moves addt's Trubs over, saves the first trassa and deletes addt's polyline.
 */
using System.Collections.Generic;
using obmevel.psm_knl.psm_Kernel;
using obmevel.psm_knl.psm_Global;
using milevo;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.ApplicationServices;

namespace milania
{
    public static class MngConnect
    {
        public static List<ConnectedTrassa> variants;

        public static void LoadVariants()
        {
            // variants is replaced on every call, so when PrTrasses is null the list is left empty
            // rather than null.
            variants = new List<ConnectedTrassa>();
            Trasses lst = psm_Vars.PrTrasses;
            if (lst == null)
                return;
            foreach (Trassa t1 in lst)
            {
                List<Trassa> all = lst.FindByType(t1.TypeComm);
                // Candidates share t1's TypeComm but have a different axis ID, so a trassa is
                // never paired with itself.
                List<Trassa> alls = all.FindAll(x => x.AXE.ID != t1.AXE.ID);
                if (alls != null)
                {
                    // Only candidates whose axis passes PntEqual2D against t1's Lastbase are kept,
                    // and t1 is recorded only if at least one matches.
                    List<Trassa> first = alls.FindAll(x => x.AXE.PntEqual2D(t1.AXE.Lastbase));
                    if (first != null)
                    {

                        if (first.Count > 0)
                        {
                            variants.Add(new ConnectedTrassa(t1, first));
                        }
                    }
                }
            }

        }
    }

    public class ConnectedTrassa
    {
        public Trassa first;
        public List<Trassa> adds;
        /// <summary>
        /// The constructor does not set addt, so PlusTrassa returns without changes until a caller
        /// assigns it.
        /// </summary>
        public Trassa addt;

        public override string ToString()
        {
            return first.SolutionName;
        }
        public ConnectedTrassa(Trassa f,List<Trassa> lst)
        {
            this.first = f;
            this.adds = lst;
        }

        public void PlusTrassa()
        {
            if (first == null || addt == null)
                return;
            Polyline p1 = GetAxis(first);
            Polyline p2 = GetAxis(addt);
            if (p1 == null || p2 == null)
                return;

            acad_Func.acadnet_poly_add_vertex(p1, p2);
            // Starting at 1 leaves vertex 0 of the added axis out of first.AXE, so a three-vertex
            // axis adds two pikets.
            for (int i = 1; i < p2.NumberOfVertices; i++)
            {
                double x = p2.GetPoint2dAt(i).X;
                double y = p2.GetPoint2dAt(i).Y;
                first.AXE.Add(new piket(x, y));
            }
          
            foreach (Communic c in addt.Trubs)
            {
                first.Trubs.Add(c);
            }
            first.TrassaPiket.y = addt.TrassaPiket.y;


            // The merged data is saved before the added polyline is deleted.
            first.SaveLocal_Data_Segments(false, false, true);
            first.SaveLocal_MainData();

            acad_Func.delete_EntById(p2.ObjectId);
        }

        public Polyline GetAxis(Trassa t)
        {
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null) return null;
            Entity ent = null;
            acad_Func.get_obj_ByHandle(t.AXE.ID, doc, ref ent);
            // Returns null when no document is active or the handle does not resolve to a
            // Polyline, which makes PlusTrassa return early.
            return ent as Polyline;
        }
    }

}
