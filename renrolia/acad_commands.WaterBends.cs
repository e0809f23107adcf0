/*
 * Adds an AutoCAD command that finds where two Civil 3D pipes meet inside a well outline. It
 * labels each such joint with its turn angle. For each new joint of 2 degrees or more, it picks a
 * standard elbow or a pair of elbows, inserts the elbow block and a matching thrust block, and
 * trims both pipes back to the block's ends. Every pipe is paired with every other one, so each
 * joint is met twice: the label is added on each visit, while a list of handled joint points keeps
 * the inserts to one per joint. Placement uses get3pnt to read the block's polyline ends and
 * calc_Base_angel to find bisector points of the block and of the pipes, then rotates the block to
 * match, trims the pipes with clac_pnt_kromka_point, and moves and turns the block about p2's new
 * end. select_std_otvod names the fitting, and add_std_otvod tallies fittings by size for a report
 * that is shown and copied to the clipboard.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using psm_atm.obmevel;
using obmevel.psm_knl;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace renrolia
{
    public partial class acad_commands
    {
        /// <summary>
        /// Entry point of the command. It returns at once if the pick fails or no document is
        /// active. The counters are: k, fitting counts per size; turn_cnt, joints that got an elbow
        /// block; stop_cnt, thrust blocks inserted.
        /// </summary>
        [CommandMethod("PSM_CIVIL_VODA_OTVOD")]
        public void COMM_CIVIL_VODA_OTV()
        {
            bool f_ = false;
            Entity ret_o = null;
            acad_Func.get_ent("Укажите контур колодца", out f_, out ret_o);
            if (!f_) return;
            List<Entity> wellsid = new List<Entity>();

            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (acDoc == null) return;
            Database acCurDb = acDoc.Database;
            // Fills wellsid from the layer of the picked entity; these outlines decide which
            // joints are handled below.
            acadnet_select(acCurDb, ret_o.Layer, acad_commands.PSM_PLY, "", ref wellsid);
            List<Pipe> pipes = get_pipes(false);
            int turn_cnt = 0;
            int stop_cnt = 0;

            // point holds each joint that already got a block, so the reversed pair reaching the
            // same joint adds no second one. k and pos are parallel: k[j] counts elbows of pos[j]
            // degrees.
            List<Point3d> point = new List<Point3d>();
            int[] k = {0,0,0,0,0};
            string[] pos = {"10","15","30","45","90"};

            foreach (Pipe p1 in pipes)
            {
                foreach (Pipe p2 in pipes)
                {
                    // Pairs are ordered, so each connected pair is checked twice, once from each
                    // pipe.
                    if (!p1.Equals(p2))
                    {
                        Point3d p3 = new Point3d(0d, 0d, 0d);
                        // When IsConnect returns true, p3 holds the joint point used by every step
                        // below.
                        if (IsConnect(p1, p2, ref p3))
                        {
                            // The joint is kept if any collected outline contains it. With
                            // no outlines collected, every joint is kept. Each entity on the layer
                            // must be a Polyline, or the cast throws outside any catch and the
                            // command stops.
                            bool t = wellsid.Count == 0;
                            foreach(Entity ent in wellsid)
                            {
                                if (0 != point_InPolygone(p3, (Polyline)ent)) { t = true; break; }
                            }
                            if (t)// только в колодце
                            {
                                // Y stays true only for a joint not yet found in point.
                                bool Y = true;
                                if (point.Count > 0)
                                    foreach (Point3d tm in point)
                                        if (tm.Equals(p3))
                                        { Y = false; break; }
                                // Yes1 and Yes2 mark which end of each pipe is at the joint, and
                                // bp1 and bp3 take the far ends; a match within 0.01 in plan
                                // counts as at the joint. Example: p1 from the joint (0,0) to
                                // (10,0) gives Yes1 = 0 and bp1 = (10,0), and p2 ending at the
                                // joint gives Yes2 = 1 with bp3 at its start.
                                int Yes1 = 1;
                                int Yes2 = 0;
                                psm_Kernel.piket bp1 = new psm_Kernel.piket(p1.StartPoint.X, p1.StartPoint.Y);
                                if (isEqalPnt2d(p1.StartPoint, p3, .01)) { Yes1 = 0; bp1 = new psm_Kernel.piket(p1.EndPoint.X, p1.EndPoint.Y); }
                                psm_Kernel.piket bp2 = new psm_Kernel.piket(p3.X, p3.Y);
                                
                                psm_Kernel.piket bp3 = new psm_Kernel.piket(p2.EndPoint.X, p2.EndPoint.Y);
                                if (isEqalPnt2d(p2.EndPoint, p3, .01)) { Yes2 = 1; bp3 = new psm_Kernel.piket(p2.StartPoint.X, p2.StartPoint.Y); }

                                psm_Kernel.piket l1 = MakeLine(bp1, bp2);
                                psm_Kernel.piket l2 = MakeLine(bp2, bp3);

                                // ang is turned from radians to degrees and rounded to two places,
                                // so 0.6 gives 34.38.
                                double ang = PSM_COMM_GET_ANGEL(l1, l2);
                                double dang = Math.Round((180.0 * ang) / Math.PI, 2);
                                // max_seg is 300 and enters both block names as (int)(300 * 1000)
                                // = 300000.
                                double max_seg = 300;

                                // The label sits at the joint, 2 units high, with two digits each
                                // side of the point and the %%d degree code, so 7.5 shows as
                                // 07.50°. Angles of 92 or more, or under 2, get color 1 instead of
                                // 5.
                                DBText tt = new DBText();
                                tt.Position = p3;
                                tt.Height = 2.0;
                                tt.TextString = string.Format("{0:00.00}", dang) + "%%d";
                                tt.ColorIndex = 5;
                                if (dang >= 92.0 || dang < 2.0) tt.ColorIndex = 1;
                                acad_Func.add_Ent(tt);
                                if (Y)
                                {// добавляем поворот
                                    // An exception in these steps ends this joint's work without a
                                    // message, and anything already added or edited stays in
                                    // place.
                                    try
                                    {
                                        // Turns under 2 degrees get only the label.
                                        if (dang >= 2)
                                        {
                                            bool need_ins = true;
                                            if (dang >= 2 && dang <= 5)
                                            {
                                                if (max_seg <= 0.30001) need_ins = false;
                                            }
                                            if (need_ins)
                                            {
                                                // Example: 34.38 gives "30". The tally is raised
                                                // before the block is created, so it also counts
                                                // joints where creation returns null.
                                                string pName = select_std_otvod(dang, 2);
                                                add_std_otvod(pName, ref k);

                                                ObjectId idBlock = new ObjectId();
                                                // For "30" the elbow block name is
                                                // "_ИКП_отвод_30_Д_300000_ВЧШГ".
                                                string filename = "_ИКП_" + "отвод_" + pName + "_Д_" + ((int)(max_seg * 1000.0)).ToString() + "_ВЧШГ";
                                                acadnet_Blocks_AddByName_(filename, ref idBlock, true);

                                                // The thrust block name always carries two angles: a
                                                // single "30" becomes "30+00", while "10+30" stays
                                                // as is.
                                                string or = pName;
                                                if (pName.IndexOf("+") == -1) { or += "+00"; }

                                                ObjectId idBlockU = new ObjectId();
                                                string filenameU = "_ИКП__УПОР_ГОРИЗ_ВЧШГ__Д_" + ((int)(max_seg * 1000.0)).ToString() + "_УГОЛ_" + or + "_ГЛУБИНА_2";
                                                acadnet_Blocks_AddByName_(filenameU, ref idBlockU, false);

                                                BlockReference bref = acadnet_Create_BlockReference(idBlock, p3, .001);
                                                if (bref != null)
                                                {
                                                    // pnts[0] and pnts[2] are ends of the block's
                                                    // longest polyline. Index 1 is set to the joint, so
                                                    // both bisectors are measured from the same vertex.
                                                    Point2d[] pnts = get3pnt(bref);

                                                    pnts[1] = PiketToPnt2d(bp2);

                                                    Point2d tang = new Point2d(0.0, 0.0);
                                                    Point2d[] cl2 = { PiketToPnt2d(bp1), PiketToPnt2d(bp2), PiketToPnt2d(bp3) };

                                                    Point2d c12 = new Point2d(0.0, 0.0);

                                                    // If either call fails, the block is added as
                                                    // created at the joint, with no rotation, trimming
                                                    // or move.
                                                    if (calc_Base_angel(pnts, ref tang) &&
                                                        calc_Base_angel(cl2, ref c12))// нашли ось блока отвода
                                                    {
                                                        // anga and anga2 are headings from the joint to the
                                                        // block's and the pipes' bisector points. Rotation
                                                        // is set to their difference to turn the block's
                                                        // bisector onto the pipes'; for example, 0.2 and 1.0
                                                        // rad give 0.8.
                                                        double anga = MyAng(new Point2d(bp2.x, bp2.y), tang);

                                                        double anga2 = MyAng(new Point2d(bp2.x, bp2.y), c12);
                                                        double pol = anga2 - anga;
                                                        bref.Rotation = pol;
                                                        // The ends are read again after rotating. lp1 and
                                                        // lp2 are the plan distances from the joint to block
                                                        // ends 0 and 2.
                                                        Point2d[] tp = get3pnt(bref);
                                                        tp[1] = PiketToPnt2d(bp2);
                                                        double d1 = tp[0].X - bp2.x;
                                                        double e1 = tp[0].Y - bp2.y;
                                                        double d2 = tp[2].X - bp2.x;
                                                        double e2 = tp[2].Y - bp2.y;
                                                        double lp1 = Math.Sqrt(d1 * d1 + e1 * e1);
                                                        double lp2 = Math.Sqrt(d2 * d2 + e2 * e2);

                                                        // t13 joins p1's far end to block end 0, and t23
                                                        // joins block end 2 to p2's far end. If cross_ent
                                                        // reports they cross, end 0 faces p2 rather than p1,
                                                        // so the branch below swaps lengths and ends.
                                                        Line t13 = new Line(new Point3d(bp1.x, bp1.y, 0.0), new Point3d(tp[0].X, tp[0].Y, 0.0));
                                                        Line t23 = new Line(new Point3d(tp[2].X, tp[2].Y, 0.0), new Point3d(bp3.x, bp3.y, 0.0));

                                                        bool cr1 = acad_Func.cross_ent(t13, t23);
                                                        double xdist = 0.0;
                                                        double ydist = 0.0;
                                                        Point3d po0 = new Point3d(p3.X, p3.Y, 0.0);
                                                        Point3d po2 = new Point3d(p3.X, p3.Y, 0.0);
                                                        int ddd = 0;
                                                        // Crossed case: p1 is trimmed by lp2 and p2 by lp1,
                                                        // and the move puts block end 0 on p2's new end. ddd
                                                        // = 3 picks the last polyline vertex as the end that
                                                        // must meet p1.
                                                        if (cr1)
                                                        {

                                                            // Yes1 and Yes2 pick the pipe end at the joint: 1
                                                            // means EndPoint, 0 means StartPoint. If the offset
                                                            // is not shorter than the pipe, the pipe is left
                                                            // alone and po0 or po2 stays at the joint, which
                                                            // the steps below then use.
                                                            if (clac_pnt_kromka_point(p1, Yes1, lp2, ref po0))
                                                                acadnet_pipe_edit_point(p1, Yes1, new Point2d(po0.X, po0.Y), false);
                                                            if (clac_pnt_kromka_point(p2, Yes2, lp1, ref po2))
                                                                acadnet_pipe_edit_point(p2, Yes2, new Point2d(po2.X, po2.Y), false);

                                                            xdist = po2.X - tp[0].X;
                                                            ydist = po2.Y - tp[0].Y;
                                                            ddd = 3;
                                                        }
                                                        else
                                                        {

                                                            // Uncrossed case: each pipe is trimmed by the
                                                            // distance to the block end on its side, for example
                                                            // lp1 = 0.4 moves p1's joint end back 0.4. The move
                                                            // puts block end 2 on p2's new end, and ddd = 0
                                                            // picks end 0 for p1.
                                                            if (clac_pnt_kromka_point(p1, Yes1, lp1, ref po0))
                                                                acadnet_pipe_edit_point(p1, Yes1, new Point2d(po0.X, po0.Y), false);
                                                            if (clac_pnt_kromka_point(p2, Yes2, lp2, ref po2))
                                                                acadnet_pipe_edit_point(p2, Yes2, new Point2d(po2.X, po2.Y), false);

                                                            xdist = po2.X - tp[2].X;
                                                            ydist = po2.Y - tp[2].Y;
                                                            ddd = 0;
                                                        }
                                                        // move_ent takes an Entity by ref, so the reference
                                                        // is cast there and back.
                                                        Entity bxref = bref as Entity;
                                                        acad_Func.move_ent(ref bxref, xdist, ydist, 0.0);
                                                        bref = bxref as BlockReference;

                                                        Point2d[] tx = get3pnt(bref);

                                                        // tline runs in red from p1's trimmed end to the
                                                        // joint, along p1's axis.
                                                        Line tline = new Line(new Point3d(po0.X, po0.Y, 0.0), new Point3d(bp2.x, bp2.y, 0.0));
                                                        tline.ColorIndex = 1;
                                                        acad_Func.add_Ent(tline);

                                                        psm_Kernel.piket cp2 = new psm_Kernel.piket(tx[ddd].X, tx[ddd].Y);

                                                        // The circle about p2's new end passes through the
                                                        // block's p1-side end. Where it meets tline is the
                                                        // point on p1's axis at the same distance from po2.
                                                        double D_X7 = acad_Func.get_Dist2d(po2, new Point3d(tx[ddd].X, tx[ddd].Y, 0.0));
                                                        Circle tc = new Circle();
                                                        tc.Radius = D_X7;
                                                        tc.Center = Pnt2dToPnt3d(Pnt3dToPnt2d(po2));

                                                        acad_Func.add_Ent(tc);
                                                        Point3d mpoint = new Point3d(0.0, 0.0, 0.0);
                                                        // If they meet, the block turns about po2 by the
                                                        // heading of mpoint minus that of the p1-side end,
                                                        // for example 1.2 − 1.0 = 0.2 rad. This brings that
                                                        // end onto p1's axis while the p2 end stays put. If
                                                        // they do not meet, the block keeps its moved
                                                        // position.
                                                        if (acad_Func.cross_ent_pnt(tline, tc, ref mpoint))
                                                        {

                                                            // Small marker circles show mpoint and the block end
                                                            // in color 40 and po2 in color 6.
                                                            Circle t1 = new Circle();
                                                            t1.Center = Pnt2dToPnt3d(Pnt3dToPnt2d(mpoint));
                                                            t1.ColorIndex = 40;
                                                            t1.Radius = .01;
                                                            Circle t2 = new Circle();
                                                            t2.Center = new Point3d(cp2.x, cp2.y, 0.0);
                                                            t2.ColorIndex = 40;
                                                            t2.Radius = .01;

                                                            psm_Kernel.piket ip3 = new psm_Kernel.piket(po2.X, po2.Y);
                                                            Circle t3 = new Circle();
                                                            t3.Center = new Point3d(ip3.x, ip3.y, 0.0);
                                                            t3.ColorIndex = 6;
                                                            t3.Radius = .01;


                                                            acad_Func.add_Ent(t1);
                                                            acad_Func.add_Ent(t2);
                                                            acad_Func.add_Ent(t3);

                                                            psm_Kernel.piket l11 = MakeLine(new psm_Kernel.piket(mpoint.X, mpoint.Y), ip3);
                                                            psm_Kernel.piket l21 = MakeLine(cp2, ip3);
                                                            psm_Kernel.piket l31 = MakeLine(ip3, new psm_Kernel.piket(ip3.x + 10, ip3.y));

                                                            Point2d holo = new Point2d(ip3.x, ip3.y);
                                                            double ang1 = MyAng(holo, Pnt3dToPnt2d(mpoint));
                                                            double ang2 = MyAng(holo, new Point2d(cp2.x, cp2.y));

                                                            double rotAng = (ang1) - (ang2);

                                                            acadnet_Primitive_Rotate_blk(ref bref, rotAng, po2);
                                                        }
                                                    }

                                                    // The elbow is added and its joint is recorded, so
                                                    // the reversed pair skips it, and the turn is
                                                    // counted.
                                                    if (bref != null)
                                                    {
                                                        acad_Func.add_Ent(bref);
                                                        
                                                        point.Add(p3);
                                                        turn_cnt++;
                                                        //add to prim
                                                        try
                                                        {

                                                            // The thrust block copies the elbow's position and
                                                            // rotation. On a null reference a message ("no block
                                                            // reference for insertion") is shown and stop_cnt
                                                            // stays unchanged. An exception here is swallowed
                                                            // and does not undo the elbow's count.
                                                            BlockReference bref2 = acadnet_Create_BlockReference(idBlockU, bref.Position, .001);
                                                            if (bref2 != null)
                                                            {
                                                                bref2.Position = bref.Position;
                                                                bref2.Rotation = bref.Rotation;
                                                                acad_Func.add_Ent(bref2);
                                                                stop_cnt++;
                                                            }
                                                            else
                                                            {
                                                                MessageBox.Show("нет ссылки на вставку блока");
                                                            }
                                                        }
                                                        catch { }

                                                    }
                                                } // bref != null
                                            }// need ins
                                        } // need ang
                                    }
                                    catch (System.Exception)
                                    {
                                    }
                                } //y
                            } // t
                        }
                    }
                }
            }

            // One line per size, then totals. Example: a single 37-degree joint picks "10+30",
            // giving k = {1,0,1,0,0}, a fitting total of 2 and a turn count of 1.
            string mes = "";
            int tot = 0;
            for (int j = 0; j < k.Length; j++)
            {
                mes += ("Отвод " + pos[j] + " градусов " + k[j].ToString() + " шт." + "\n");
                tot += k[j];
            }
            mes += "Всего:" + "\n" + "Отводов: " + tot.ToString() + "\n" + "Поворотов:" + turn_cnt.ToString() + "\n" + "Уопров: " + stop_cnt.ToString();
            Clipboard.SetText(mes);
            MessageBox.Show(mes);
          }


        /// <summary>
        /// Returns the point dist along the pipe's plan axis from the end chosen by num: 1 means
        /// EndPoint, anything else StartPoint. Example: a pipe 5 long with num 1 and dist 0.8 gives
        /// the point 0.8 from EndPoint toward StartPoint. If dist is not less than the length or
        /// the call throws, it returns false and ret is left as it was.
        /// </summary>
        public static bool clac_pnt_kromka_point(Pipe t, int num, double dist, ref Point3d ret)
        {
            Point3d p1 = new Point3d(t.StartPoint.X, t.StartPoint.Y, 0.0);
            Point3d p2 = new Point3d(t.EndPoint.X, t.EndPoint.Y, 0.0);
            Line l1 = new Line(p1, p2);
            if (num == 1) { l1 = new Line(p2, p1); }
            try
            {
                if (dist < l1.Length)
                {
                    ret =  l1.GetPointAtDist(dist);
                    return true;
                }
                return false;
            }
            catch (System.Exception) { return false;}

        }

        /// <summary>
        /// Heading from p1 to p2 in radians, in the range −π to π; (0,0) to (0,1) gives π/2.
        /// </summary>
        public static double MyAng(Point2d p1, Point2d p2)
        {
            double dx = p2.X - p1.X;
            double dy = p2.Y - p1.Y;
            return Math.Atan2(dy, dx);
        }

        /// <summary>
        /// Finds a point on the bisector of the angle at pnt3[1], between the arms to pnt3[0] and
        /// pnt3[2]. It steps 0.05 along each arm and takes the midpoint of the two points, so arms
        /// along +X and +Y give (0.025, 0.025) from the vertex. Both arms and a small result circle
        /// are added to the drawing in color 6. It returns false when pnt3 is null or a step fails,
        /// and it needs at least three entries.
        /// </summary>
        public static bool calc_Base_angel(Point2d[] pnt3, ref Point2d ret)
        {
            if (pnt3 != null)
            {
                Point3d pax = new Point3d(0.0, 0.0, 0.0);
                Point3d pay = new Point3d(0.0, 0.0, 0.0);
                Line tl = new Line(Pnt2dToPnt3d(pnt3[1]), Pnt2dToPnt3d(pnt3[0]));
                tl.ColorIndex = 6;
                Line tl2 = new Line(Pnt2dToPnt3d(pnt3[1]), Pnt2dToPnt3d(pnt3[2]));
                tl2.ColorIndex = 6;
                acad_Func.add_Ent(tl);
                acad_Func.add_Ent(tl2);
                bool ter = getPntInline(tl, 0.05, ref pax);
                bool ter2 = getPntInline(tl2, 0.05, ref pay);
                if (ter && ter2)
                {
                    Point2d c = getcntLine(new Line(pax, pay));
                    ret = c;
                    Circle circ = new Circle();
                    circ.Center = new Point3d(c.X, c.Y, 0.0);
                    circ.Radius = .02;
                    circ.ColorIndex = 6;
                    acad_Func.add_Ent(circ);
                    return true;
                }

            }
            return false;
        }

        /// <summary>
        /// Drops nothing: Z is set to 0.
        /// </summary>
        public static Point3d Pnt2dToPnt3d(Point2d p)
        {
            return new Point3d(p.X, p.Y, 0.0);   
        }

        /// <summary>
        /// Z is discarded.
        /// </summary>
        public static Point2d Pnt3dToPnt2d(Point3d p)
        {
            return new Point2d(p.X, p.Y);
        }

        public static Point2d PiketToPnt2d(psm_Kernel.piket p)
        {
            return new Point2d(p.x, p.y);
        }

        /// <summary>
        /// Adds to the size tallies in k, using the same index order as pos.
        /// </summary>
        public void add_std_otvod(string str, ref int[] k)
        {
            // Each angle counts once per appearance in the name, so "10+30" raises k[0] and k[2].
            // The indices must stay in line with pos in the report.
            if(str.IndexOf("10") != -1) k[0]++;
            // "10+10" also contains "10", so it raises k[0] twice, once for each elbow.
            if (str.IndexOf("10+10") != -1) k[0]++;
            if (str.IndexOf("15") != -1) k[1]++;
            if (str.IndexOf("30") != -1) k[2]++;
            if (str.IndexOf("45") != -1) k[3]++;
            if (str.IndexOf("90") != -1) k[4]++;
        }

        /// <summary>
        /// Maps a turn in degrees to a fitting name, using single sizes near 10, 15, 30, 45 and
        /// combinations between them. Edges: 12.5 gives "10", 17.5 to 22.5 give "10+10", 23 gives
        /// "10+15", 57.5 to 67.5 give "15+45", and 82.5 and up give "90". An angle under anglow
        /// fails every test and also returns "90"; the command calls it only with 2 or more.
        /// </summary>
        public string select_std_otvod(double ang, double anglow)
        {
            if (ang >= anglow && ang <= 12.5) return "10";
            else
            if (ang > 12.5 && ang < 17.5) return "15";
            else
            if (ang >= 17.5 && ang <= 22.5) return "10+10";
            else
            if (ang > 22.5 && ang < 27.5) return "10+15";
            else
            if (ang >= 27.5 && ang <= 35.0) return "30";
            else
            if (ang > 35.0 && ang < 42.5) return "10+30";
            else
            if (ang >= 42.5 && ang <= 50.0) return "45";
            else
            if (ang > 50.0 && ang < 57.5) return "10+45";
            else
            if (ang >= 57.5 && ang <= 67.5) return "15+45";
            else
            if (ang > 67.5 && ang < 82.5) return "30+45";
            else
                return "90";
        }

       

        /// <summary>
        /// Point at dist from the line's start. It returns false instead of throwing when
        /// GetPointAtDist fails.
        /// </summary>
        public static bool getPntInline(Line ln, double dist, ref Point3d ret)
        {
            try
            {
                ret = ln.GetPointAtDist(dist);
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Midpoint of the line, built from its bounding box; (0,4) to (2,0) gives (1,2).
        /// </summary>
        public static Point2d getcntLine(Line ln)
        {
            double minx = Math.Min(ln.StartPoint.X, ln.EndPoint.X);
            double miny = Math.Min(ln.StartPoint.Y, ln.EndPoint.Y);
            double maxx = Math.Max(ln.StartPoint.X, ln.EndPoint.X);
            double maxy = Math.Max(ln.StartPoint.Y, ln.EndPoint.Y);
            return new Point2d(minx+(maxx-minx)/2.0, miny+(maxy-miny)/2.0);
        }

        /// <summary>
        /// Explodes the block reference and returns a clone of the first polyline found, at
        /// elevation 0. It returns null when there is none.
        /// </summary>
        public Polyline getAxeOtvod(BlockReference bref)
        {
            DBObjectCollection oc = new DBObjectCollection();
            bref.Explode(oc);
            if (oc != null)
            {
                foreach (Entity item in oc)
                {
                    if (item is Polyline)
                    {
                        Polyline temp = item.Clone() as Polyline;
                        temp.Elevation = 0.0;return temp;
                    }
                }
                return null;
            }
            return null;
        }

        /// <summary>
        /// Explodes the block reference and keeps a clone of the longest polyline; zero-length ones
        /// are skipped, and on a tie the first one wins. The result holds vertex 0, then (0,0) at
        /// index 1 for callers to overwrite with the joint, then the second-to-last and last
        /// vertices. It returns null when no polyline has positive length.
        /// </summary>
        public static Point2d[] get3pnt (BlockReference bref)
        {
            DBObjectCollection oc = new DBObjectCollection();// получаем все линии, арки и окружности
            bref.Explode(oc);
            Object maxentity = null;
            double maxval = 0;
            Point2d difz = new Point2d(0.0, 0.0);
            bool special = false;
            if (oc != null)
            {
                foreach (Entity item in oc) // заполним объекты
               {
                    if (item is Polyline)
                    {
                        Polyline temp = item as Polyline;
                        if (temp.Length > maxval) { maxval = temp.Length; maxentity = item.Clone(); }
                    }
                }
            }
            if (maxentity != null)
            {
                Polyline pline = maxentity as Polyline;

                if (special)
                {
                    Point2d[] ret = { pline.GetPoint2dAt(1), difz, pline.GetPoint2dAt(pline.NumberOfVertices - 2) };
                    return ret;
                }
                else
                {
                    // nn is the second-to-last vertex index, so a two-vertex polyline gives nn = 0
                    // and entries 0 and 2 coincide.
                    int nn = pline.NumberOfVertices - 2;
                    Point2d[] ret = { pline.GetPoint2dAt(0), difz, pline.GetPoint2dAt(nn), pline.GetPoint2dAt(nn + 1) };
                    return ret;
                }
            }
            else
            {
                return null;
            }
        }
    }
}
