/*
 * Turns a set of triangles into a list of their distinct edges. ExecuteData runs a fixed pipeline
 * over shared instance state. The triangles are read and their bounding box is stored in range,
 * and their edges are gathered into Lns. A grid of square cells of side Q covering range is
 * allocated in QR, and each edge is placed in one cell, where duplicates are dropped. The
 * remaining edges are returned as two-point pikets, and each step reads fields written by the one
 * before, so the calls must keep this order.
 */
using System.Collections.Generic;
using System.Linq;

using obmevel.psm_knl;
using System;

/// ===========================================
/// типы данных
/// ===========================================



namespace milania {
   public  class drawManager {
        public QRegion[] QR;
        /// <summary>
        /// Side length of a grid cell, in the same units as the triangle coordinates.
        /// </summary>
        public double Q = 35;
        public List<Line2d> Lns;

        public List<Trg2d> trgs;
        public Line2d range;

        public psm_Kernel.arrPikets ExecuteData(psm_Kernel.arrPikets itrgs) {
            acad_load_trg(itrgs);
            MakeLine();
            CreateRegions();
            SetRegions();
            return getLns();
        }
       
        /// <summary>
        /// Each piket is taken as a triangle whose other two vertices are reached through GetBase
        /// and GetBase of that; trgs is replaced on every call.
        /// </summary>
        private void acad_load_trg(psm_Kernel.arrPikets itrgs) {


            double xmin = double.MaxValue;
            double ymin = double.MaxValue;
            double xmax = double.MinValue;
            double ymax = double.MinValue;

            point2d[] px;

            trgs = new List<Trg2d>();


            foreach (psm_Kernel.piket p1 in itrgs) {

                px = new point2d[]{
                    new point2d(p1.x,p1.y),
                    new point2d(p1.GetBase().x,p1.GetBase().y),
                    new point2d(p1.GetBase().GetBase().x,p1.GetBase().GetBase().y),                  
                };


                for (short i = 0; i <= 2; i++) {
                    xmax = Math.Max(xmax, px[i].x);
                    ymax = Math.Max(ymax, px[i].y);
                    xmin = Math.Min(xmin, px[i].x);
                    ymin = Math.Min(ymin, px[i].y);
                }

               
                trgs.Add(new Trg2d(px[0],px[1],px[2]));
                
            }

            // range serves only as a box: p1 holds the minimum corner and p2 the maximum.
            range = new drawManager.Line2d(new point2d(xmin, ymin),new point2d(xmax, ymax),false);

        }

        /// ====================================
        /// генерация линий
        /// ====================================
        private void MakeLine() {
            Lns = new List<Line2d>();
            foreach (Trg2d t in trgs) {
               Lns.AddRange(t.grn);
            }
        }

        /// <summary>
        /// Each surviving edge becomes a piket at its first endpoint, with a piket at its other
        /// endpoint added to it.
        /// </summary>
        private psm_Kernel.arrPikets getLns() {
            psm_Kernel.arrPikets ret = new psm_Kernel.arrPikets();
            psm_Kernel.piket pk;
            foreach (QRegion qr in QR) {
                foreach (Line2d l in qr.lns) {
                    pk = new psm_Kernel.piket(l.p1.x, l.p1.y);
                    pk.Add(new psm_Kernel.piket(l.p2.x, l.p2.y));
                    ret.Add(pk);
                }
            }
            return ret;
        }

        private void CreateRegions() {
            // Cells per axis are span divided by Q, truncated, plus one, so a point on the maximum
            // edge still has a cell; a span of 100 with Q 35 gives 3 columns.
            int nx = (int)Math.Truncate((range.p2.x - range.p1.x) / Q) + 1;
            int ny = (int)Math.Truncate((range.p2.y - range.p1.y) / Q) + 1;

            QR = new QRegion[nx * ny];
            for (int i = 0; i < QR.Length; i++) {
                QR[i] = new QRegion(){ lns = new List<Line2d>()};
            }
         
        }
        private void SetRegions() {
            double sizex = range.p2.x - range.p1.x;
            int nx = (int)Math.Truncate(sizex / Q) + 1;
            int x, y, pos;
            foreach (drawManager.Line2d ln in Lns) {
                // An edge goes to the cell holding its minimum x and minimum y, so equal edges in
                // either direction always land in the same cell; with range from (0, 0) to (100,
                // 50) and Q 35 (nx 3), an edge whose smallest coordinates are (40, 10) gets x 1, y
                // 0, pos 1.
                x = (int)((Math.Min(ln.p1.x, ln.p2.x) - range.p1.x) / Q);
                y = (int)((Math.Min(ln.p1.y, ln.p2.y) - range.p1.y) / Q);
                pos = y * nx + x;
                QR[pos].lns.Add(ln);
            }

            foreach (QRegion qr in QR) {
                qr.RemoveLns();
            }

            // The full edge list is released once every edge lives in a cell.
            Lns.Clear(); Lns = null;
        }


        /// ========================================
        /// квадрат 
        /// разбиение треугольника по сторонам
        /// ========================================

        public class QRegion {
            public List<Line2d> lns;
            /// <summary>
            /// Marks each later copy of an edge as deleted while keeping the first, because lines
            /// already marked are skipped in both roles; removal then walks backwards so RemoveAt
            /// does not shift unvisited indices.
            /// </summary>
            public void RemoveLns() {
                int LC = lns.Count;
                for (int i = 0; i < LC; i++) {
                    for (int j = 0; j < LC; j++) {
                        if (i != j && !lns[i].del && !lns[j].del) {
                            if (lns[i].LineEuqal(lns[j])) {
                                lns[j].del = true;
                            }
                        }
                    }
                }

                for (int i = lns.Count - 1; i >= 0; i--) {
                    if (lns[i].del) {
                        lns.RemoveAt(i);
                    }
                }
            }
        }

       

        /// ========================================
        /// точка на плоскости
        /// ========================================
        public class point2d {
            public double x, y;
            public point2d(double _x, double _y) {
                x = _x; y = _y;
            }
            public bool PntEuqal(point2d p) {
                return (x == p.x && y == p.y);
            }
        }

        /// ========================================
        /// линия на плоскости
        /// ========================================
        public class Line2d {
            public point2d p1, p2;
            public Line2d(point2d _p1, point2d _p2, bool d) {
                p1 = _p1; p2 = _p2; del = d;
            }
            public bool del = false;
            public bool LineEuqal(Line2d Ln) {
                // Endpoints are compared exactly and edges match in either direction, so an edge
                // shared by two neighbouring triangles is found even when listed reversed.
                return (p1.PntEuqal(Ln.p1) && p2.PntEuqal(Ln.p2) || p1.PntEuqal(Ln.p2) && p2.PntEuqal(Ln.p1));
            }

        }
        /// ========================================
        /// треугольник на плоскости
        /// ========================================
        public class Trg2d {
            public Line2d[] grn = new Line2d[3];
            public Trg2d(point2d p1, point2d p2, point2d p3) {

                grn[0] = new Line2d(p1, p2,false);
                grn[1] = new Line2d(p2, p3,false);
                // The third edge runs from p1 to p3; direction does not matter to LineEuqal.
                grn[2] = new Line2d(p1, p3,false);

            }
        }

      
      
      
      
        /// =====================================================
        /// точка 3d 
        /// учели 2 знака после запятой.
        /// =====================================================
        public class pnt3dInt {
            public ushort X, Y, Z;
            public pnt3dInt(double x, double y, double z) {
                // Coordinates are kept as hundredths: the cast truncates toward zero, so 12.345
                // becomes 1234.
                X = (ushort)(x * 100);
                Y = (ushort)(y * 100);
                Z = (ushort)(z * 100);
            }
            public pnt3dInt(ushort x, ushort y, ushort z) {
                X = x; Y = y; Z = z;
            }
        }


        /// =====================================================
        /// треугольник 3d 
        /// =====================================================
        public class Trg3dInt {
           public  pnt3dInt p1, p2, p3;
        }

        /// <summary>
        /// Holds a growing list of Trg3dInt added one at a time.
        /// </summary>
        public class Klaster3d {
            public  List<Trg3dInt> trgs;
            public Klaster3d() {
                trgs=new List<Trg3dInt>();
            }
            public void add(Trg3dInt t) {
                trgs.Add(t);
            }
        }
    }
}
