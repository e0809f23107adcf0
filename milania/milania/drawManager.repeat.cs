/*
 * Turns a set of triangles into a list of unique edges. Each input piket and its two chained base
 * pikets form one triangle, whose three edges are collected. The edges are bucketed into square
 * regions of side Q by the lower-left corner of each edge's extent, and repeats are removed within
 * each region. The remaining edges come back as two-point pikets. ExecuteData keeps the needed
 * order: loading sets trgs and range, MakeLine needs trgs, CreateRegions needs range, and
 * SetRegions needs both Lns and QR.
 */
using System;
using System.Collections.Generic;
using obmevel.psm_knl.psm_Kernel;

namespace milania
{
    public class drawManager
    {
        /// <summary>
        /// Side length of each square region in drawing units.
        /// </summary>
        public double Q = 35;
        public QRegion[] QR;
        public List<Line2d> Lns;
        public List<Trg2d> trgs;
        public Line2d range;
        
        public arrPikets ExecuteData(arrPikets itrgs)
        {
            acad_load_trg(itrgs);
            MakeLine();
            CreateRegions();
            SetRegions();
            return getLns();
        }
        /// <summary>
        /// Each piket supplies one triangle: its own point, its base and its base's base. range
        /// becomes the bounding box of all vertices, from the smallest x and y to the largest.
        /// </summary>
        void acad_load_trg(arrPikets itrgs)
        {
            double minx = Double.MaxValue;
            double miny = Double.MaxValue;
            double maxx = Double.MinValue;
            double maxy = Double.MinValue;
            trgs = new List<Trg2d>();
            foreach (piket p in (List<piket>)itrgs)
            {
                point2d[] pn = new point2d[]{
                    new point2d(p.x,p.y)
                ,
                    new point2d(p.GetBase().x,p.GetBase().y)
                ,
                    new point2d( p.GetBase().GetBase().x,p.GetBase().GetBase().y)};
                for (short i = 0; i <= 2; i++)
                {
                    maxx = Math.Max(maxx, pn[i].x);
                    maxy = Math.Max(maxy, pn[i].y);
                    minx = Math.Min(minx, pn[i].x);
                    miny = Math.Min(miny, pn[i].y);
                    
                }

                // Neighbouring triangles share edges, so a shared edge is added once per triangle
                // as separate Line2d objects, and these repeats are what RemoveLns removes.
                trgs.Add(new Trg2d(pn[0], pn[1], pn[2]));

                
            }
            range = new Line2d(new point2d(minx,miny),new point2d(maxx,maxy),false);
        }
        void MakeLine()
        {
            Lns = new List<Line2d>();
            foreach (Trg2d C in trgs)
            {
                Lns.AddRange(C.grn);
            }
        }
        arrPikets getLns()
        {
            arrPikets p = new arrPikets();
            foreach (QRegion qr in QR)
            {
                foreach (Line2d l in qr.lns)
                {
                    piket p1 = new piket(l.p1.x, l.p1.y, null, null, null, null);
                    p1.Add(new piket(l.p2.x, l.p2.y));
                    p.Add(p1);
                }
            }
            return p;
        }
        void CreateRegions()
        {
            // Region counts per axis are truncated quotients plus one: a width of 100 with Q 35
            // gives 2 + 1 = 3 columns, so an edge starting at the far right still fits.
            int horxcount = (int)Math.Truncate((range.p2.x - range.p1.x) / Q) + 1;
            int quadycount = (int)Math.Truncate((range.p2.y - range.p1.y) / Q) + 1;
            
            QR = new QRegion[horxcount * quadycount];
            for (int i = 0; i < QR.Length; i++)
            {
                QR[i] = new QRegion();
                QR[i].lns = new List<Line2d>();

            }
        }
        void SetRegions()
        {
            double width = range.p2.x - range.p1.x;
            int xcount = (int)Math.Truncate(width / Q) + 1;
            
            int qx;
            int qy;
            int Qidx;
            foreach(Line2d l in Lns)
            {
                // Buckets by the smaller x and smaller y of the two endpoints, so two copies of an
                // edge land in the same region even when stored in reverse. For example, min x 80
                // with range x 10 gives (80-10)/35 = 2; Qidx is then row-major, qy*xcount + qx.
                qx = (int)((Math.Min(l.p1.x, l.p2.x) - range.p1.x) / Q);
                qy = (int)((Math.Min(l.p1.y, l.p2.y) - range.p1.y) / Q); 
                Qidx = qy * xcount + qx;
                QR[Qidx].lns.Add(l);


            }
            foreach(QRegion qr in QR)
            {
                qr.RemoveLns();
            }
            // The flat edge list is dropped after distribution; only the regions in QR hold edges
            // from here on.
            Lns.Clear();
            Lns = null;

            
        }
        public class QRegion
        {
            public List<Line2d> lns;
            /// <summary>
            /// Compares every ordered pair of live edges and flags the later copy. The lowest index
            /// of each group of equal edges survives, because a flagged edge is skipped as i0.
            /// Flagged edges are then removed from the back so the indices left to visit stay
            /// valid. The cost is quadratic in the region's edge count.
            /// </summary>
            public void RemoveLns()
            {
                int c =  lns.Count;
                for(int i0=0;i0<c;i0++)
                    for (int j0 = 0; j0 < c; j0++)
                    {
                        if (i0 == j0) continue;
                        if (!lns[i0].del && !lns[j0].del&&lns[i0].LineEuqal(lns[j0]))
                        {
                            lns[j0].del = true;
                            continue;
                        }
                    }
                for (int k = lns.Count - 1; k >= 0; k--)
                {
                    if (lns[k].del)
                    {
                        lns.RemoveAt(k);
                    }
                }
            }
        }

        public class point2d
        {
            public double x;
            public double y;
            public point2d(double _x, double _y)
            {
                x = _x;
                y = _y;
            }
            public bool PntEuqal(point2d p)
            {
                // Uses exact == on doubles, so points that differ by a rounding error count as
                // different and their edges are not merged.
                return x == p.x && y == p.y;
                
            }
        }
        public class Line2d
        {
            public bool del;
            public point2d p1;
            public point2d p2;
            public Line2d(point2d _p1, point2d _p2, bool d)
            {
                p1 = _p1;
                p2 = _p2;
                del = d;
            }
            
            /// <summary>
            /// Equal in either direction, so p1-p2 matches p2-p1.
            /// </summary>
            public bool LineEuqal(Line2d Ln)
            {
                return (p1.PntEuqal(Ln.p1) && p2.PntEuqal(Ln.p2)) ||
                       (p1.PntEuqal(Ln.p2) && p2.PntEuqal(Ln.p1)); 
                
            }
        }
        public class Trg2d
        {
            /// <summary>
            /// Edges are p1-p2, p2-p3 and p1-p3.
            /// </summary>
            public Line2d[] grn = new Line2d[3];  
            public Trg2d(point2d p1, point2d p2, point2d p3)
            {
                grn[0] = new Line2d(p1, p2, false);
                grn[1] = new Line2d(p2, p3, false);
                grn[2] = new Line2d(p1, p3, false);
            }
        }
        public class Klaster3d
        {
            public List<Trg3dInt> trgs;
            public Klaster3d()
            {
                trgs = new List<Trg3dInt>();
            }
            public void add(Trg3dInt t)
            {
                trgs.Add(t);
            }
        }
        public class pnt3dInt
        {
            public ushort X;
            public ushort Y;
            public ushort Z;
            public pnt3dInt(double x, double y, double z)
            {
                // Coordinates are scaled by 100 and truncated to ushort: 2.567 gives 256.7 and
                // then 256. Values below 0 or above 655.35 do not fit a ushort.
                X = (ushort)(x * 100);
                Y = (ushort)(y * 100);
                Z = (ushort)(z * 100);
            }
            public pnt3dInt(ushort x, ushort y, ushort z)
            {
                X = x;
                Y = y;
                Z = z;
            }
        }
        public class Trg3dInt
        {
            public pnt3dInt p1;
            public pnt3dInt p2;
            public pnt3dInt p3;
        }
    }
}
