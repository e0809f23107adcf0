/*
 * Labels Civil 3D pipe networks in the drawing and checks how their pipes connect end to end.
 * draw_otmetky runs in two phases. First it writes invert, diameter, slope and length labels and a
 * slope arrow for pipes in the chosen networks. Then it asks for a TIN surface and labels each
 * item from get_colodecs with a ground height and its smallest pipe angle, copying a sorted angle
 * table to the clipboard. COMM_CIVIL_VDS_COL matches pipe pairs whose ends meet in plan, and
 * MakeLine12 joins two lines with connecting segments.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices.Filters;
using Autodesk.AutoCAD.ApplicationServices;
using obmevel.psm_knl;

using acadapp = Autodesk.AutoCAD.ApplicationServices.Application;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;


namespace renrolia
{
    partial class acad_commands
    {
        /// <summary>
        /// samle picks the compact height-only label for each structure; hs holds the network names
        /// whose pipes get labelled.
        /// </summary>
        public void draw_otmetky(bool samle, HashSet<string> hs = null)
        {
            // With no network names nothing is drawn, not even the structure labels of the second
            // phase.
            if (hs == null || hs.Count == 0) return;
            List<string> layers = new List<string>();
            foreach (string s in hs)
            {
                layers.Add(s);
            }
            var pipes = get_pipes(true);

            List<string> layerZV = new List<string>();
            foreach (var item in pipes)
            {
                Pipe v = item;
                // Pipes whose NetworkName is not among the chosen names get no labels.
                if (layers.IndexOf(v.NetworkName) == -1) continue;

                double dx = v.EndPoint.X - v.StartPoint.X;
                double dy = v.EndPoint.Y - v.StartPoint.Y;
                // Plan direction from start to end in radians; it rotates the start and mid
                // labels, and the slope arrow and its texts.
                double angel = Math.Atan2(dy, dx);

                // Inverts are the centre Z minus half the inner diameter; for start Z 100.5 and
                // diameter 0.4, lH is 100.30.
                double rd = v.InnerDiameterOrWidth / 2;
                double lH = v.StartPoint.Z - rd;
                double rH = v.EndPoint.Z - rd;

                // %%C is the AutoCAD diameter sign; the cast truncates, so 0.4 m becomes "%%C400".
                string s_d = "%%C" + ((int)(v.InnerDiameterOrWidth * 1000)) + "";

                DBText dB1 = new DBText();
                dB1.Position = Pnt2dToPnt3d(Pnt3dToPnt2d(v.StartPoint));
                dB1.Height = 0.3;
                dB1.ColorIndex = 7;
                dB1.Rotation = angel;

                dB1.TextString = String.Format("{0:000.00}", lH);
                acad_Func.add_Ent(dB1);


                DBText dB2 = new DBText();
                dB2.Position = Pnt2dToPnt3d(Pnt3dToPnt2d(v.EndPoint));
                dB2.Height = 0.3;
                dB2.ColorIndex = 6;
                // Adding π turns the end label a half turn against the start label.
                dB2.Rotation = angel + 180 * Math.PI / 180;
                dB2.TextString = String.Format("{0:000.00}", rH);
                acad_Func.add_Ent(dB2);

                DBText dB = new DBText();

                // Equals the plan midpoint of the pipe, with Z forced to 0.
                Point3d pitem = new Point3d(Math.Min(v.StartPoint.X, v.EndPoint.X) + Math.Abs(dx) / 2, Math.Min(v.StartPoint.Y, v.EndPoint.Y) + Math.Abs(dy) / 2, 0);

                dB.Position = pitem;
                dB.Height = 0.3;
                dB.ColorIndex = 30;
                dB.Rotation = angel;

                dB.TextString = s_d;
                acad_Func.add_Ent(dB);

                double hh1 = Math.Min(v.StartPoint.Z, v.EndPoint.Z);
                double hh2 = Math.Abs(v.StartPoint.Z - v.EndPoint.Z);
                double hd = 0;
                if (v.Length2D != 0)
                {
                    // hd is the slope as a ratio: a drop of 0.3 over 60 m gives 0.005, shown as
                    // "0.0050"; a zero plan length leaves it 0.
                    hd = Math.Abs(hh2 / v.Length2D);
                }

                Polyline poly = new Polyline();
                double sh = 0.5;
                double wide2 = 1;
                double wide3 = 0.1;
                // The arrow is drawn along +X from pitem: a 3-unit shaft 0.5 wide, then a 1-unit
                // head tapering from 1 to 0.1.
                poly.AddVertexAt(0, Pnt3dToPnt2d(pitem), 0, sh, sh);
                poly.AddVertexAt(1, new Point2d(pitem.X + 3, pitem.Y), 0, wide2, wide3);
                poly.AddVertexAt(2, new Point2d(pitem.X + 4, pitem.Y), 0, wide3, wide3);
                poly.ColorIndex = 33;

                var polyN = poly as Entity;

                // Flipping the angle when the start is lower makes the arrow face the other way,
                // so it points toward the lower end of the pipe.
                if (v.StartPoint.Z < v.EndPoint.Z) angel = angel + 180 * Math.PI / 180;

                acadnet_Primitive_Rotate(ref polyN, angel, pitem);
                acad_Func.add_Ent(polyN);

                // SHOW TEXT

                var shtxt = new DBText();
                double hdSh = angel;

                shtxt.Position = new Point3d(pitem.X, pitem.Y + 1, 0);
                shtxt.HorizontalMode = TextHorizontalMode.TextCenter;
                shtxt.VerticalMode = TextVerticalMode.TextVerticalMid;
                // With centre/middle alignment, AlignmentPoint rather than Position places the
                // text, so both are set to the same point.
                shtxt.AlignmentPoint = shtxt.Position;

                shtxt.Height = 1.5;
                shtxt.ColorIndex = 44;
                if (hdSh > Math.PI / 2 && hdSh < -Math.PI / 2)
                    shtxt.Rotation = -hdSh;
                else
                    shtxt.Rotation = hdSh;



                shtxt.TextString = String.Format("{0:0.0000}", Math.Abs(hd));

                var shtxtN = shtxt as Entity;

                // A rotation outside ±π/2 gets a further half turn about pitem before the text is
                // added.
                if (shtxt.Rotation > Math.PI / 2 || shtxt.Rotation < -Math.PI / 2)
                    acadnet_Primitive_Rotate(ref shtxtN, Math.PI, pitem);

                // The clone keeps the slope text's alignment and rotation, so the length label
                // lines up with it and sits 1.5 units higher; 60 m prints as "60.0".
                var dbtC = shtxtN.Clone() as DBText;

                dbtC.TextString = String.Format("{0:#00.0}", v.Length2D);

                Point3d p0sh = dbtC.Position;
                dbtC.Height = 7;
                dbtC.Position = new Point3d(p0sh.X, p0sh.Y + 1.5, 0);


                acad_Func.add_Ent(dbtC);
                // The pipe labels are already in the drawing at this point, so a failed surface
                // pick below does not undo them.
                acad_Func.add_Ent(shtxtN);
            }

            bool flag = false;
            Entity surfEnt;
            ObjectId id = acad_Func.get_ent("Укажите поверхность-tin", out flag, out surfEnt);

            if (surfEnt == null) return;
            // Anything other than a Civil surface ends the command here, and no structure labels
            // are drawn.
            if (!(surfEnt is Autodesk.Civil.DatabaseServices.Surface)) return;

            Autodesk.Civil.DatabaseServices.Surface surf = surfEnt as Autodesk.Civil.DatabaseServices.Surface;
            List<Entity> lis = new List<Entity>();
            var PP = get_colodecs();
            if (PP == null) return;
            foreach (var item1 in PP)
            {
                double h = 0;
                string s = "";
                // h receives the surface height at the structure's plan position and is used in
                // both label styles.
                getH_formSurface(out h, surf, item1.Position.X, item1.Position.Y);
                Point3d mp = new Point3d(item1.Position.X + 3, item1.Position.Y + 2, 0);


                // minA collects the smallest angle over all connected pipes; it stays at
                // double.MaxValue if none is found.
                double minA = double.MaxValue;
                for (int i = 0; i < item1.ConnectedPipesCount; i++)
                {
                    Entity abj = acad_Func.get_entByID(item1.get_ConnectedPipe(i));
                    if (abj != null)
                    {
                        Pipe prom = abj as Pipe;

                        double dy = prom.EndPoint.Y - prom.StartPoint.Y;
                        double dx = prom.EndPoint.X - prom.StartPoint.X;

                        double angel = 0;
                        // A pipe with no X change, or one whose angle calculation throws, counts
                        // as angle 0, which then becomes the minimum.
                        if (dx != 0)
                        {
                            try
                            {
                                var colpt = Get3HarPnt(item1, prom, prom);
                                var wa = MakeLine(new psm_Kernel.piket(colpt[0].X, colpt[0].Y, null, null, null, null, ""), new psm_Kernel.piket(colpt[1].X, colpt[1].Y, null, null, null, null, ""));
                                var wa2 = MakeLine(new psm_Kernel.piket(colpt[1].X, colpt[1].Y, null, null, null, null, ""), new psm_Kernel.piket(colpt[1].X + 10, colpt[1].Y, null, null, null, null, ""));
                                angel = PSM_COMM_GET_ANGEL(wa, wa2);
                            }
                            catch { }
                        }

                        if (angel < minA) minA = angel;
                    }
                }
                if (item1.ConnectedPipesCount > 0)
                {
                    // minA is in radians and printed in degrees; π/4 gives "45.00".
                    string text = String.Format("{0:00.00}", 180 * minA / Math.PI);
                    // Each row is tab-separated: network name, normalised structure name, angle.
                    layerZV.Add(item1.NetworkName + "\t" + NormTxt(item1.Name, '-') + '\t' + text);

                    double ss = 0.5;
                    DBText dB1 = new DBText();
                    dB1.Position = mp;
                    dB1.ColorIndex = 40;
                    dB1.Height = ss;
                    dB1.TextString = text;

                    lis.Add(dB1);
                }
                double textHeight = 0.5;
                if (!samle)
                {
                    textHeight = 0.25;
                    // The full label lists Y, X and surface height each multiplied by 1000 and
                    // rounded with no decimals; Y 12.3456 prints as "12346".
                    s = "СЮ:" + String.Format("{0:#}", item1.Position.Y * 1000) + '\n' +
                        "ЗВ:" + String.Format("{0:#}", item1.Position.X * 1000) + '\n' +
                        "Z:" + String.Format("{0:#}", h * 1000);
                }
                else
                {
                    // In the compact style the text moves to 1.5 above the structure and shows the
                    // height as, for example, "105.20".
                    mp = new Point3d(item1.Position.X, item1.Position.Y + 1.5, 0);
                    s = String.Format("{0:000.00}", h);
                }
                MText mt = new MText();
                mt.Location = mp;
                mt.ColorIndex = 1;
                mt.Height = textHeight;
                mt.Contents = s;
                if (!samle)
                {
                    // The leader line joins the structure to the offset full label.
                    Line ll = new Line(new Point3d(item1.Position.X, item1.Position.Y, 0), new Point3d(mt.Location.X, mt.Location.Y, 0));
                    ll.ColorIndex = 1;
                    lis.Add(ll);
                }
                lis.Add(mt);
            }
            // All structure texts and leaders are added in one call after the loop.
            acad_Func.add_Ents(lis);
            if (layerZV.Count > 0)
            {
                // Sorting orders rows by network name first, since it leads each row; the joined
                // text replaces the clipboard contents.
                layerZV.Sort();
                string buf = "";
                foreach (var item in layerZV)
                {
                    buf += item + '\n';
                }
                Clipboard.SetText(buf);
            }
        }

        [CommandMethod("PSM_CIVIL_VDS_COL")]
        public void COMM_CIVIL_VDS_COL()
        {
            // a counts pipe pairs for which the overload COMM_CIVIL_VDS_COL(Pipe, Pipe) returns
            // true.
            int a = 0;
            List<Pipe> ppipes = get_pipes(false);
            for (int i = 0; i < ppipes.Count; i++)
            {
                for (int j = 1; j < ppipes.Count; j++)
                {
                    if (i == j) continue;
                    try
                    {
                        Pipe p1 = ppipes[i];
                        Pipe p2 = ppipes[j];
                        // Pairs are passed so that the first pipe's end meets the second pipe's
                        // start; the check compares plan X and Y exactly, with no tolerance.
                        if (pntEuqal2d(p1.EndPoint, p2.StartPoint))
                        {
                            if (COMM_CIVIL_VDS_COL(p1, p2))
                            {
                                a++;
                            }
                        }
                        else if (pntEuqal2d(p2.EndPoint, p1.StartPoint))
                        {
                            if (COMM_CIVIL_VDS_COL(p2, p1))
                            {
                                a++;
                            }
                        }
                        else if (pntEuqal2d(p1.EndPoint, p2.EndPoint))
                        {
                            // When the two ends meet, p1 is cloned and its start and end are
                            // swapped, so the clone flows into the shared point after p2 and the
                            // pipe in the drawing is left as it is.
                            var p1b2b = p1.Clone() as Pipe;
                            Point3d p3 = new Point3d(p1b2b.StartPoint.X, p1b2b.StartPoint.Y, p1b2b.StartPoint.Z);
                            Point3d p4 = new Point3d(p1b2b.EndPoint.X, p1b2b.EndPoint.Y, p1b2b.EndPoint.Z);
                            p1b2b.StartPoint = p4;
                            p1b2b.EndPoint = p3;
                            if (COMM_CIVIL_VDS_COL(p2, p1b2b))
                            {
                                a++;
                            }

                        }
                        else if (pntEuqal2d(p1.StartPoint, p2.StartPoint))
                        {
                            // When the two starts meet, the reversed clone of p1 leads into p2.
                            var p1b2b = p1.Clone() as Pipe;
                            Point3d p3 = new Point3d(p1b2b.StartPoint.X, p1b2b.StartPoint.Y, p1b2b.StartPoint.Z);
                            Point3d p4 = new Point3d(p1b2b.EndPoint.X, p1b2b.EndPoint.Y, p1b2b.EndPoint.Z);
                            p1b2b.StartPoint = p4;
                            p1b2b.EndPoint = p3;
                            if (COMM_CIVIL_VDS_COL(p1b2b, p2))
                            {
                                a++;
                            }
                        }
                    }
                    catch (System.Exception e)
                    {
                        // An error on one pair is shown and the loops go on with the next pair.
                        MessageBox.Show("Ошибка 333: " + e.Message);
                    }
                }
            }
            MessageBox.Show("Найдено решений " + a.ToString());
        }

        /// <summary>
        /// Exchanges the two points through ref parameters.
        /// </summary>
        public void SwapPipePnt(ref Point3d p1, ref Point3d p2)
        {
            Point3d pt = p1;
            p1 = p2;
            p2 = pt;
        }

        /// <summary>
        /// Exact equality of X and Y; Z is ignored.
        /// </summary>
        public bool pntEuqal2d(Point3d p1, Point3d p2)
        {
            return p1.X == p2.X && p1.Y == p2.Y;
        }

        /// <summary>
        /// Both ids are expected to be Lines: it draws start-to-start and end-to-end connectors in
        /// colour col, then deletes the second line.
        /// </summary>
        public void MakeLine12(ObjectId id1, ObjectId id2, int col)
        {

            Entity en1 = acad_Func.get_entByID(id1);
            Entity en2 = acad_Func.get_entByID(id2);
            // If either entity is not found, nothing is drawn or deleted.
            if (en1 == null || en2 == null) return;
            var pp1 = (en1 as Line).StartPoint;
            var pp2 = (en1 as Line).EndPoint;
            var ip1 = (en2 as Line).StartPoint;
            var ip2 = (en2 as Line).EndPoint;
            Line l1 = new Line(pp1, ip1);
            Line l2 = new Line(pp2, ip2);
            l1.ColorIndex = col;
            l2.ColorIndex = col;
            acad_Func.add_Ent(l1);
            acad_Func.add_Ent(l2);
            acad_Func.ent_delete(id2);
        }

    }
}
