/*
 * Builds a one-time list of pipe junction nodes from the project's routes of one type, then
 * classifies each node by the angles of the pipes that meet there and places a fitting where two
 * pipes meet in a near-straight line. Calc walks each route's pipes. GetNodeByPOS merges nodes
 * that have identical plan coordinates, and AddConn attaches pipes of other routes that end at a
 * node. clacNode intersects a unit circle around a node with its pipes and uses Angel and
 * AngelControl to pick a case. The static scale m, screen origin cPnt and Graphics gr are shared
 * with the drawing classes and must be set through init before anything is drawn.
 */
using obmevel.psm_knl.psm_Kernel;
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_Errors;
using obmevel.psm_knl.psm_User;
using System.Collections.Generic;
using System.Drawing;
namespace psm_project
{
    public static class Shema
    {
        /// <summary>
        /// Plan-to-pixel scale factor; plan coordinates are multiplied by it when mapped to the
        /// screen.
        /// </summary>
        public static double m;
        public static Point cPnt; //точка на картинке
        public static Graphics gr;
        public static List<Communic> axis;
        /// <summary>
        /// Once this list is non-null, Calc does nothing, so it also marks the node list as built.
        /// </summary>
        public static List<psmNode> nodes;
        //вращение точки pnt вокрут точки PntBase
        public static piket RotatePnt(double rad, piket PntBase, piket pnt)
        {
            pnt.x -= PntBase.x;
            pnt.y -= PntBase.y;
            double nx = pnt.x * System.Math.Cos(rad) + pnt.y * System.Math.Sin(rad);
            double ny = pnt.y * System.Math.Cos(rad) - pnt.x * System.Math.Sin(rad);
            nx += PntBase.x;
            ny += PntBase.y;
            return new piket(nx, ny);
        }

        /// <summary>
        /// Must run before any drawing, since the graphics code reads m, cPnt and gr from here.
        /// </summary>
        public static void init(double _m, Point _cPnt, Graphics _gr)
        {
            m = _m;
            gr = _gr;
            cPnt = _cPnt;
        }
      
        public static void AddConn(ref psmNode n, ref List<Trassa> trss, string id)
        {
            // A pipe of another route joins the node when either end of its plan segment, the
            // segment point or its GetBase point, matches the node position exactly; the route
            // whose axis ID equals id is skipped.
            foreach (Trassa s in trss)
            {
                if (id != s.AXE.ID)
                {
                    foreach (Communic c in s.Trubs)
                    {
                        piket p = c.AXE.PlanSegment;
                        if (p != null)
                        {
                            // Exact floating-point equality, so ends that differ by any rounding
                            // are not joined.
                            if (n.pos.x == p.x && n.pos.y == p.y)
                            {
                                n.Conns.cAdd(c);
                            }

                            if (n.pos.x == p.GetBase().x && n.pos.y == p.GetBase().y)
                            {
                                n.Conns.cAdd(c);
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Arranges the endpoints of the two segments as outer point, shared vertex and outer point
        /// in sv1, sv2 and sv3. With no matching endpoints it keeps p1, p1's base and p2's base.
        /// </summary>
        public static double Angel(piket p1, piket p2, ref piket Vector)
        {
            piket p11 = p1;
            piket p12 = p1.GetBase();
            piket p21 = p2;
            piket p22 = p2.GetBase();
            piket[] pnts = new piket[] { p11, p12, p21, p22 };

            piket sv1 = pnts[0];
            piket sv2 = pnts[1];
            piket sv3 = pnts[3];

            // Each check that matches overrides the ones before it: p1 equal to p2 makes p1 the
            // vertex with both bases outside; equal bases make base1 the vertex; p1 equal to p2's
            // base makes p1 the vertex.
            if (pnts[0].PntEqual2D(pnts[2])) { sv1 = pnts[1]; sv2 = pnts[0]; }
            if (pnts[1].PntEqual2D(pnts[3])) { sv2 = pnts[1]; sv3 = pnts[2]; }
            if (pnts[0].PntEqual2D(pnts[3])) { sv1 = pnts[1]; sv2 = pnts[0]; sv3 = pnts[2]; }
            // New pikets are made here, so the Add calls below never touch the input points.
            sv1 = new piket(sv1.x, sv1.y);
            sv2 = new piket(sv2.x, sv2.y);
            sv3 = new piket(sv3.x, sv3.y);
            sv2.Add(sv3);

            Vector = sv1; Vector.Add(sv2); Vector.Add(sv3);

            double a = obmevel.psm_knl.psm_User.functions.PSM_COMM_GET_ANGEL(sv1, sv2);
            // Reads the angle as radians, converts it to degrees and measures it from 180: a = π/2
            // gives 90 and a = 0 gives 180. AngelControl's 175–185 band therefore matches results
            // near 0 or 2π.
            return System.Math.Abs(180 - 180 * a / System.Math.PI);
        }
        /// <summary>
        /// Returns the node at exactly the same plan x and y, or a new node that is not yet in
        /// nodes; asNew tells the caller it must add the node itself.
        /// </summary>
        public static psmNode GetNodeByPOS(piket posPlan, ref bool asNew)
        {
            psmNode n = null;
            if (nodes.Count > 0)
            {
                n = nodes.Find(delegate (psmNode x) { return (x.pos.x == posPlan.x && x.pos.y == posPlan.y); });
            }
            asNew = (n == null);
            if (asNew)
            {
                n = new psmNode(posPlan);
            }
            return n;
        }
        /// <summary>
        /// Runs only while nodes is null, so the node list is built on the first call and never
        /// rebuilt.
        /// </summary>
        public static void Calc()
        {
            if (nodes != null)
            { return; }
            nodes = new List<psmNode>();
            axis = new List<Communic>();
            // Only routes returned for this type string are walked. Only those whose peresLock is
            // "Нет" get nodes, but AddConn searches the whole list.
            List<Trassa> trss = (psm_Vars.PrTrasses as Trasses).FindByType("Водопровод");
            foreach (Trassa tr in trss)
            {
                if (tr != null)
                {
                    if (tr.peresLock == "Нет")
                    {
                        foreach (Communic truba in tr.Trubs)
                        {
                            piket p = truba.AXE.PlanSegment;
                            if (p != null)
                            {
                                bool asNew = false;
                                // The node sits at the pipe's plan segment point and collects this
                                // pipe, touching pipes of other routes and the previous pipe of
                                // the same route.
                                psmNode n = GetNodeByPOS(p, ref asNew);
                                if (n != null)
                                {
                                    n.Conns.cAdd(truba);
                                    AddConn(ref n, ref trss, tr.AXE.ID);
                                    Communic prevT = truba.GetPrevTrb(1);
                                    if (prevT != null)
                                    {
                                        n.Conns.cAdd(prevT);
                                    }
                                    // The node is added only after its connections are filled, and
                                    // only when GetNodeByPOS created it.
                                    if (asNew) { nodes.Add(n); }
                                   
                                    Communic nextT = truba.GetNextTrb(1);
                                    // When there is no next pipe, the segment's base point also
                                    // gets a node, holding pipes of other routes that touch it;
                                    // this pipe is not added to that node.
                                    if (nextT == null)
                                    {
                                        psmNode n2 = GetNodeByPOS(p.GetBase(), ref asNew);
                                        AddConn(ref n2, ref trss, tr.AXE.ID);
                                        if (asNew) { nodes.Add(n2); }
                                    }
                                }
                            }
                        }
                    }

                }

            }
        }
        /// <summary>
        /// Only nodes with more than one connection are examined. A radius-1 AutoCAD Circle centred
        /// on the node is intersected with the line of each connected segment, and the first hit
        /// per segment is kept. The number of hits (2, 3 or 4) then selects the case handled below.
        /// </summary>
        public static void clacNode(psmNode n)
        {
            if (n == null) { return; }
            if (n.Conns.Count > 1)
            {
                double CircleRadius = 1;
                Autodesk.AutoCAD.DatabaseServices.Circle C = new Autodesk.AutoCAD.DatabaseServices.Circle();
                C.Radius = CircleRadius;
                C.Center = new Autodesk.AutoCAD.Geometry.Point3d(n.pos.x, n.pos.y, 0);
                C.ColorIndex = 1;
                List<Autodesk.AutoCAD.Geometry.Point3d> IntersP = new List<Autodesk.AutoCAD.Geometry.Point3d>();
                if (n.Conns == null)
                { return; }

                foreach (Communic s in n.Conns)
                {
                    piket p = s.AXE.PlanSegment;
                    Autodesk.AutoCAD.DatabaseServices.Line _l = new Autodesk.AutoCAD.DatabaseServices.Line(new Autodesk.AutoCAD.Geometry.Point3d(p.x, p.y, 0), new Autodesk.AutoCAD.Geometry.Point3d(p.GetBase().x, p.GetBase().y, 0));
                    Autodesk.AutoCAD.Geometry.Point3dCollection col_Inters = new Autodesk.AutoCAD.Geometry.Point3dCollection();
                    C.IntersectWith(_l, Autodesk.AutoCAD.DatabaseServices.Intersect.ExtendThis, new Autodesk.AutoCAD.Geometry.Plane(), col_Inters, new System.IntPtr(0), new System.IntPtr(0));
                    if (col_Inters.Count > 0) { IntersP.Add(col_Inters[0]); }
                }
                // With two hits, the angle between the first two connections decides. k = 0 leaves
                // the node unchanged. k = 1 (85–95 degrees) places the inner network at the node
                // with rotation 0. k = 2 uses the midpoint of the two hits and the slope of their
                // bounding-box diagonal.
                if (IntersP.Count == 2)
                {
                    //Нодальный узел с 2-мя outersекциями
                    piket p1 = n.Conns[0].AXE.PlanSegment;
                    piket p2 = n.Conns[1].AXE.PlanSegment;
                    piket vector = null;
                    double a = Angel(p1, p2, ref vector);
                    int k = AngelControl(a);
                    Autodesk.AutoCAD.Geometry.Point3d _mid = new Autodesk.AutoCAD.Geometry.Point3d(n.pos.x, n.pos.y, 0);

                    double rot = 0;
                    if (k == 2)
                    {
                        double X_left_bottom = System.Math.Min(IntersP[0].X, IntersP[1].X);
                        double Y_left_bottom = System.Math.Min(IntersP[0].Y, IntersP[1].Y);
                        double X_right_top = System.Math.Max(IntersP[0].X, IntersP[1].X);
                        double Y_right_top = System.Math.Max(IntersP[0].Y, IntersP[1].Y);

                        // The first argument is never positive, so rot lies between -90 and 0
                        // degrees: hits (0,1) and (0,-1) give atan2(-2, 0) = -90, while hits (1,0)
                        // and (-1,0) give 0.
                        rot = 180 * System.Math.Atan2(Y_left_bottom - Y_right_top, X_right_top - X_left_bottom) / System.Math.PI;

                        _mid = new Autodesk.AutoCAD.Geometry.Point3d(
                            X_left_bottom + (X_right_top - X_left_bottom) / 2,
                            Y_left_bottom + (Y_right_top - Y_left_bottom) / 2, 0);
                    }

                    if (k != 0)
                    {
                        n.nwInner = new psmNetWork(new psmNode(new piket(_mid.X, _mid.Y)));

                        int d1 = n.Conns[0].GetProjectDia(false);
                        int d2 = n.Conns[1].GetProjectDia(false);
                        // A patrubok of length 500, with its flanges, becomes the start element
                        // only when both pipes have the same project diameter. It is placed at the
                        // node position, not at _mid.
                        if (d1 == d2)
                        {
                            int l = 500;
                            psmPatrubok pa = new psmPatrubok(n.pos, l, d1, rot);
                            n.StartElem = pa;
                        }
                    }

                }

                // With three hits, the first connection is checked against the second and, unless
                // those two fall in the 175–185 band, against the third.
                if (IntersP.Count == 3)
                {
                    piket p1 = n.Conns[0].AXE.PlanSegment;
                    piket p2 = n.Conns[1].AXE.PlanSegment;
                    piket p3 = n.Conns[2].AXE.PlanSegment;
                    piket vector1 = null;
                    double a1 = Angel(p1, p2, ref vector1);
                    int k1 = AngelControl(a1);
                    if (k1 != 2)
                    {
                        piket vector2 = null;
                        double a2 = Angel(p1, p3, ref vector2);
                        int k2 = AngelControl(a2);
                    }
                }
                // With four hits, Select180 supplies the index of the first connection and of the
                // one lying in the 175–185 band with it, and the midpoint of those two hits is
                // computed.
                if (IntersP.Count == 4)
                {
                    piket perp1 = null;
                    piket perp2 = null;
                    int i1 = 0;
                    int i2 = 0;
                    Select180(n, ref perp1, ref perp2, ref i1, ref i2);


                    double X_left_bottom = System.Math.Min(IntersP[i1].X, IntersP[i2].X);
                    double Y_left_bottom = System.Math.Min(IntersP[i1].Y, IntersP[i2].Y);
                    double X_right_top = System.Math.Max(IntersP[i1].X, IntersP[i2].X);
                    double Y_right_top = System.Math.Max(IntersP[i1].Y, IntersP[i2].Y);
                    Autodesk.AutoCAD.Geometry.Point3d _mid = new Autodesk.AutoCAD.Geometry.Point3d(
                            X_left_bottom + (X_right_top - X_left_bottom) / 2,
                            Y_left_bottom + (Y_right_top - Y_left_bottom) / 2, 0);


                }
            }

        }
        /// <summary>
        /// Needs at least four connections. Compares the first connection with each of the other
        /// three in turn and reports the first pair whose angle falls in the 175–185 band,
        /// returning that pair's Vector. With no such pair it returns null and leaves i1 and i2 as
        /// they were.
        /// </summary>
        public static piket Select180(psmNode n, ref piket perp1, ref piket perp2, ref int i1, ref int i2)
        {

            piket p1 = n.Conns[0].AXE.PlanSegment;
            piket p2 = n.Conns[1].AXE.PlanSegment;
            piket p3 = n.Conns[2].AXE.PlanSegment;
            piket p4 = n.Conns[3].AXE.PlanSegment;
            piket vector1 = null;
            piket vector2 = null;
            piket vector3 = null;
            int k1 = AngelControl(Angel(p1, p2, ref vector1));
            int k2 = AngelControl(Angel(p1, p3, ref vector2));
            int k3 = AngelControl(Angel(p1, p4, ref vector3));
            if (k1 == 2)
            {
                i1 = 0;
                i2 = 1;
                return vector1;
            }
            if (k2 == 2)
            {
                i1 = 0;
                i2 = 2;
                return vector2;
            }
            if (k3 == 2)
            {
                i1 = 0;
                i2 = 3;
                return vector3;
            }
            return null;

        }
        public static piket piket3(piket p1, piket p2)
        {
            return null;
        }
        /// <summary>
        /// Classifies an angle in degrees using inclusive bands: 85–95 gives 1, 175–185 gives 2 and
        /// anything else gives 0; for example 178 gives 2 and 100 gives 0.
        /// </summary>
        public static int AngelControl(double a)
        {
            if (a >= 85 && a <= 95)
            {
                return 1;
            }
            if (a >= 175 && a <= 185)
            {
                return 2;
            }
            return 0;
        }

    }
}
