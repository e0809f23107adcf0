/*
 * Models one square cell of a cartogram grid: its lower-left position, a square outline sized from
 * the parent's Size, and the polylines lying in it. GET_OTMETKY reads every polyline vertex's
 * heights from two global triangle sets into nodes. Volume then combines those nodes with the
 * summed polyline area from AREA, so GET_OTMETKY must run after pls is filled and before Volume.
 */
using System;
using System.Collections.Generic;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using obmevel.psm_knl;
using milevo;

namespace cartogramma_Earth_AutoCAD { 
    /// =============================================
    /// фигура 
    /// =============================================



    public class Figura {
        public Autodesk.AutoCAD.Geometry.Point2d pos;
        public Cartogramma Parent;
        public List<Polyline> pls;
        public Polyline qu;
        public List<psm_Kernel.piket> nodes;
      
        
        public Figura(Point2d pos, Cartogramma parent) {
            this.pos = pos;
            this.Parent = parent;
            pls = new List<Polyline>();
            qu = acadfunc.quadro(pos.X, pos.Y, parent.Size);
            nodes = new List<psm_Kernel.piket>();
        }
        /// <summary>
        /// Returns the centre of the square of side Parent.Size cornered at pos, shifted up by dy;
        /// for pos (10, 20), Size 4 and dy 1 it gives (12, 23).
        /// </summary>
        public psm_Kernel.piket Centr(double dy=0) {
           return new psm_Kernel.piket(pos.X + Parent.Size / 2, pos.Y + Parent.Size / 2+dy);
        }
        /// <summary>
        /// Averages DH only over nodes where it is nonzero and scales by the total polyline area;
        /// DH values 0.2, 0.4 and 0 over an area of 100 give 0.3 × 100 = 30, and no nonzero node
        /// gives 0.
        /// </summary>
        public double Volume() {
            double s = 0;
            var v = nodes.FindAll(x => (x.DH() != 0));
            foreach (psm_Kernel.piket n in v) {
                s += n.DH();
            }
            if (v.Count > 0) {
                return  s/ v.Count * AREA();
            } else {
                return 0;
            }
        }
        public double AREA() {
            double s = 0;
            foreach (Polyline pl in pls) {
                s += pl.Area;
            }
            return s;
        }
    

        static Predicate<psm_Kernel.piket> ct;
      
        /// <summary>
        /// Rebuilds nodes from scratch on every call, one node per polyline vertex.
        /// </summary>
        public void GET_OTMETKY() {
            psm_Kernel.arrPikets arr= obmevel.psm_knl.psm_Global.psm_Vars.Treangles;
            psm_Kernel.arrPikets arr1 = obmevel.psm_knl.psm_Global.psm_Vars.RedTreangles;
            nodes.Clear();
            foreach (Polyline pl in pls) {
                for (int i = 0; i < pl.NumberOfVertices; i++) {
                    Point2d pnt = pl.GetPoint2dAt(i);
                    psm_Kernel.piket p = new psm_Kernel.piket(pnt.X, pl.GetPoint2dAt(i).Y);
                    psm_Kernel.piket pkIdp = acad_Func.Get_H_By_Pnt(p, arr);
                    psm_Kernel.descrH HId0 = null;
                    psm_Kernel.descrH HId1 = null;
                    if (pkIdp != null) {
                        HId0 = new psm_Kernel.descrH(pkIdp.H1.H, "не определен");
                    }
                    psm_Kernel.piket pkIdp1 = acad_Func.Get_H_By_Pnt(p, arr1);
                    if (pkIdp1 != null) {
                        HId1 = new psm_Kernel.descrH(pkIdp1.H1.H, "не определен");
                    } else {
                        // With no hit in the red set the second height reuses the first, so both
                        // stay null when neither lookup finds the point.
                        HId1 = HId0;
                    }
                    psm_Kernel.piket pn = new psm_Kernel.piket(p.x, p.y, HId0, HId1);
                    nodes.Add(pn);
                }
            }
        }
    }
}
