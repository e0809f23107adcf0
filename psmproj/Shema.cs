/*
 * Static schema state shared by the element classes. init stores the screen scale, origin and
 * Graphics that psmElementGraphics reads. Calc builds the node list once, matching nodes by exact
 * plan coordinates and collecting at each node the segments that start or end there, including
 * segments of other trasses through AddConn. clacNode then measures the angle between a node's
 * segments with Angel and AngelControl and, for straight or right-angle pairs, creates an inner
 * network and a patrubok. RotatePnt is the rotation the element graphics also use.
 */
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_Kernel;
using obmevel.psm_knl.psm_User;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace psm_proj
{
    public static class Shema
    {
        /// <summary>
        /// Pixels per plan unit; plan coordinates are multiplied by it when drawing.
        /// </summary>
        public static double m;
        /// <summary>
        /// Screen pixel of the plan origin; plan y is subtracted from its Y because screen y grows
        /// downward.
        /// </summary>
        public static Point cPnt;
        public static Graphics gr;
        public static List<Communic> axis;
        /// <summary>
        /// Null until Calc runs, and Calc fills it only on its first call.
        /// </summary>
        public static List<psmNode> nodes;







        /// <summary>
        /// Rotates pnt about PntBase by rad, clockwise with y up; pnt itself is left as it is.
        /// </summary>
        public static piket RotatePnt(double rad, piket PntBase, piket pnt)
        {
            double dx = pnt.x - PntBase.x;
            double dy = pnt.y - PntBase.y;

            // For dx=1, dy=0 and rad=π/2 this gives (0, -1), a quarter turn clockwise.
            double xx1 = dx * Math.Cos(rad) + dy * Math.Sin(rad);
            double yy1 = dy * Math.Cos(rad) - dx * Math.Sin(rad);
            xx1 = xx1 + PntBase.x;
            yy1 = yy1 + PntBase.y;
            return new piket(xx1, yy1);
        }



        /// <summary>
        /// Must run before any element is drawn, since the drawing code reads m, cPnt and gr
        /// without checks.
        /// </summary>
        public static void init(double _m, Point _cPnt, Graphics _gr)
        {
            m = _m;
            gr = _gr;
            cPnt = _cPnt;
        }

        /// <summary>
        /// Adds to n every segment of the other trasses (those whose AXE.ID differs from id) that
        /// starts or ends exactly at n's position, so a node also records crossings with other
        /// routes; cAdd keeps out duplicates.
        /// </summary>
        public static void AddConn(ref psmNode n, ref List<Trassa> trss, string id)
        {
            foreach (var tre in trss)
            {
                if (id == tre.AXE.ID) continue;
                foreach (Communic trb in tre.Trubs)
                {
                    piket p = trb.AXE.PlanSegment;
                    if (p != null)
                    {
                        if (n.pos.x == p.x && n.pos.y == p.y)
                            //Если координаты точки совпадают со стартовыми
                            n.Conns.cAdd(trb);

                        if (n.pos.x == p.GetBase().x && n.pos.y == p.GetBase().y)
                            n.Conns.cAdd(trb);
                    }


                }
            }
        }

        /// <summary>
        /// Returns the angle between two segments at their shared point, in degrees: collinear pipes
        /// give about 180, a right angle gives 90. The shared point decides which ends are the base
        /// and far points.
        /// </summary>
        public static double Angel(piket p1, piket p2, ref piket Vector)
        {
            piket[] p4 = { p1, p1.GetBase(), p2, p2.GetBase() };
            
            piket bp = p4[0];
            piket fp1 = p4[1];
            piket fp2 = p4[3];

            //Привяжем общую точку
            if (p4[0].PntEqual2D(p4[2], 0)) { bp = p4[1]; fp1 = p4[0]; }
            // After these checks fp1 is the shared point and bp and fp2 are the far ends of the
            // first and second segments; the defaults cover the chain case, where the first base
            // meets the second start.
            if (p4[1].PntEqual2D(p4[3], 0)) { fp1 = p4[1]; fp2 = p4[2]; }
            if (p4[0].PntEqual2D(p4[3], 0)) { bp = p4[1]; fp1 = p4[0]; fp2 = p4[2]; }
        


            // The points are copied, so Add links only the copies and the caller's segments stay
            // as they are.
            bp = new piket(bp.x, bp.y);
            fp1 = new piket(fp1.x, fp1.y);
            fp2 = new piket(fp2.x, fp2.y);
            fp1.Add(fp2);


            
            // Vector is bp itself: the Add calls chain bp, fp1 and fp2 for the caller, and the angle
            // reads only their positions.
            Vector = bp;
            Vector.Add(fp1);
            Vector.Add(fp2);
            
            double Ang = functions.PSM_COMM_GET_ANGEL(bp, fp1);
            return Math.Abs(180 - 180 * Ang / Math.PI);
        }

        /// <summary>
        /// Finds a listed node by exact coordinate equality, or creates one without listing it;
        /// asNew tells the caller to add it to nodes itself.
        /// </summary>
        public static psmNode GetNodeByPOS(piket posPlan, ref bool asNew)
        {
            psmNode n = null;
            if (nodes.Count > 0)
                n = nodes.Find(x => x.pos.x == posPlan.x && x.pos.y == posPlan.y);

            asNew = n == null;
            if (asNew) n = new psmNode(posPlan);

            return n;
        }

        /// <summary>
        /// Runs once: for each segment, its start point becomes a node linked to that segment, to
        /// the segment from GetPrevTrb(1) when there is one, and to touching segments of other
        /// trasses.
        /// </summary>
        public static void Calc()
        {
            if (nodes != null) return;
            nodes = new List<psmNode>();

            axis = new List<Communic>();

            // Only trasses of type "Водопровод" whose peresLock is exactly "Нет" get nodes, though
            // AddConn searches the whole type list.
            List<Trassa> trassas = psm_Vars.PrTrasses.FindByType("Водопровод");

            foreach (var trass in trassas)
            {

                if (trass == null) continue;
                if (trass.peresLock != "Нет") continue;

                foreach (Communic trb in trass.Trubs)
                {
                    piket p = trb.AXE.PlanSegment;
                    if (p != null)
                    {
                        bool asNew = false;

                        psmNode n = GetNodeByPOS(p, ref asNew);
                        if (n != null)
                        {
                            n.Conns.cAdd(trb);

                            AddConn(ref n, ref trassas, trass.AXE.ID);                    
                            Communic c_prev = trb.GetPrevTrb(1);
                            if (c_prev != null) n.Conns.cAdd(c_prev);

                            // Listing only new nodes keeps a single node for each shared position.
                            if (asNew) nodes.Add(n);


                           // Only a segment with no next segment gets a node at its base here;
                           // asNew is reused for that lookup.
                           if (trb.GetNextTrb(1) == null)
                                {
                                    psmNode nEn = GetNodeByPOS(p.GetBase(), ref asNew);
                                    nEn.Conns.cAdd(trb);
                                    AddConn(ref nEn, ref trassas, trass.AXE.ID);
                                    if (asNew) nodes.Add(nEn);
                                }
                            

                        }

                    }


                }


            }
        }

        /// <summary>
        /// For a node with more than one segment, keeps the first intersection point, if any, of
        /// each segment with a radius-1 circle around the node, and picks a layout from how many
        /// points were found.
        /// </summary>
        public static void clacNode(psmNode n)
        {
            if (n == null) return;
            if (n.Conns.Count > 1)
            {

                double rad = 1;

                // The circle serves only as geometry for IntersectWith and is not added to any
                // drawing database.
                Circle c = new Circle();
                c.Radius = rad;
                c.Center = new Point3d(n.pos.x, n.pos.y, 0);
                c.ColorIndex = 1;

                List<Point3d> intPnt = new List<Point3d>();

                if (n.Conns == null) return;

                foreach (Communic cn in n.Conns)
                {
                    piket p = cn.AXE.PlanSegment;


                    Line lin = new Line(new Point3d(p.x, p.y, 0), new Point3d(p.GetBase().x, p.GetBase().y, 0));
                    Point3dCollection pcoll = new Point3dCollection();
                    c.IntersectWith(lin, Intersect.ExtendThis, new Plane(), pcoll, IntPtr.Zero, IntPtr.Zero);
                    if (pcoll.Count > 0)
                    {
                        intPnt.Add(pcoll[0]); //Ищем точки пересечения линии и круга
                    }

                }

                // Two hits: the angle between the first two segments, classified by AngelControl,
                // chooses the node type.
                if (intPnt.Count == 2)
                {
                    piket p1 = n.Conns[0].AXE.PlanSegment;
                    piket p2 = n.Conns[1].AXE.PlanSegment;

                    
                    piket per = null;
                    double ang = Angel(p1, p2, ref per);
                    int typeNode = AngelControl(ang);

                    double minX = Math.Min(intPnt[0].X, intPnt[1].X);
                    double minY = Math.Min(intPnt[0].Y, intPnt[1].Y);
                    double maxX = Math.Max(intPnt[0].X, intPnt[1].X);
                    double maxY = Math.Max(intPnt[0].Y, intPnt[1].Y);
                    Point2d minPoint = new Point2d(minX, minY);
                    Point2d maxPoint = new Point2d(maxX, maxY);

                    Point3d nodePnt = new Point3d(n.pos.x, n.pos.y, 0);
                    double dAngele = 0;



                    if (typeNode == 2)
                    {
                        // Direction from hit 0 to hit 1 in degrees with y negated, matching the
                        // clockwise RotatePnt: hits (0,1) and (1,0) give atan2(1,1), so 45.
                        dAngele = 180*(Math.Atan2(intPnt[0].Y - intPnt[1].Y, intPnt[1].X - intPnt[0].X)) / Math.PI;
                        
                        nodePnt = new Point3d(minPoint.X + (maxPoint.X - minPoint.X) / 2, minPoint.Y + (maxPoint.Y - minPoint.Y) / 2, 0);
                        
                    }

                    if (typeNode == 1)
                    {
                    }





                    // A straight or right-angle joint gets an inner network rooted at nodePnt,
                    // which stays on the node unless the straight case moved it to the midpoint of
                    // the hits.
                    if (typeNode != 0)
                    {
                        n.nwInner = new psmNetWork(new psmNode(new piket(nodePnt.X, nodePnt.Y)));
                        
                        int dia1 = n.Conns[0].GetProjectDia(false);
                        int dia2 = n.Conns[1].GetProjectDia(false);
                        // The patrubok sits at n.pos, turned by dAngele (0 for a right angle), and
                        // takes its flanges from DataBase, so without DataBase.Load it gets none.
                        if (dia1 == dia2)
                        {
                            int l = 500;
                            psmPatrubok pPatrub = new psmPatrubok(n.pos, l, dia1, dAngele);
                            n.StartElem = pPatrub;
                            
                        }
                        return;
                    }

                }

                // Three hits: checks whether the first segment runs straight on through the
                // second, then through the third.
                if (intPnt.Count == 3)
                {
                    piket p1 = n.Conns[0].AXE.PlanSegment;
                    piket p2 = n.Conns[1].AXE.PlanSegment;
                    piket p3 = n.Conns[2].AXE.PlanSegment;

                    piket per = null;
                    double ang = Angel(p1, p2, ref per);
                    int typeNode = AngelControl(ang);
                    if (typeNode == 2)
                    {

                        return;
                    }

                    //ищем подходящую связку, у которой 180 градусов
                    piket per1 = null;
                    double ang1 = Angel(p1, p3, ref per1);
                    int typeNode1 = AngelControl(ang1);
                    if (typeNode1 == 2)
                    {

                        return;
                    }
                }


                if (intPnt.Count == 4)
                {
                    piket perp1 = null;
                    piket perp2 = null;
                    int i1 = 0; int i2 = 0;
                    // Four hits: Select180 gives the indexes of the first segment and the one
                    // straight across from it, both 0 if none is.
                    piket perp = Select180(n, ref perp1, ref perp2, ref i1, ref i2);


                    double minX = Math.Min(intPnt[i1].X, intPnt[i2].X);
                    double minY = Math.Min(intPnt[i1].Y, intPnt[i2].Y);
                    double maxX = Math.Max(intPnt[i1].X, intPnt[i2].X);
                    double maxY = Math.Max(intPnt[i1].Y, intPnt[i2].Y);
                    Point2d minPoint = new Point2d(minX, minY);
                    Point2d maxPoint = new Point2d(maxX, maxY);

                    Point3d nodePnt = new Point3d(minX + (maxX - minX)/2, minY + (maxY - minY)/2, 0);
                }


            }
        }

        /// <summary>
        /// Compares the first connection with the second, third and fourth, and returns the chain
        /// point of the first pair found at 175–185 degrees, with i1 and i2 set to their indexes;
        /// returns null if none. Needs at least four connections.
        /// </summary>
        public static piket Select180(psmNode n, ref piket perp1, ref piket perp2, ref int i1, ref int i2)
        {
            piket p1 = n.Conns[0].AXE.PlanSegment;
            piket p2 = n.Conns[1].AXE.PlanSegment;
            piket p3 = n.Conns[2].AXE.PlanSegment;
            piket p4 = n.Conns[3].AXE.PlanSegment;

            piket p12 = null;
            piket p13 = null;
            piket p14 = null;
            double ang1 = Angel(p1, p2, ref p12);
            double ang2 = Angel(p1, p3, ref p13);
            double ang3 = Angel(p1, p4, ref p14);

            int typeNode1 = AngelControl(ang1);
            int typeNode2 = AngelControl(ang2);
            int typeNode3 = AngelControl(ang3);
            if (typeNode1 == 2) { i1 = 0; i2 = 1; return p12; }
            if (typeNode2 == 2) { i1 = 0; i2 = 2; return p13; }
            if (typeNode3 == 2) { i1 = 0; i2 = 3; return p14; }

            return null;



        }

        public static piket piket3(piket p1, piket p2)
        {
            return null;
        }

        /// <summary>
        /// Classifies a joint angle in degrees: 1 for 85–95, 2 for 175–185, 0 otherwise; bounds are
        /// inclusive, so 95.0 gives 1 but 95.1 gives 0.
        /// </summary>
        public static int AngelControl(double a)
        {
            if (a >= 85 && a <= 95) return 1;
            if (a >= 175 && a <= 185) return 2;

            return 0;
        }

    }
}
