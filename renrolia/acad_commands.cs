/*
 * Helpers and one command for AutoCAD and Civil 3D drawings. They parse tab-separated coordinates,
 * test points and pipe ends against polylines through psm_Kernel.piket, and edit pipe end points,
 * each edit in its own transaction on the active document. They also offset curves toward a picked
 * side, check that each structure's pipe ends match its connected-pipe count and mark mismatches
 * with circles, and collect text from selected entities. Last, they choose a well type and the
 * ring stacks for its neck from integer heights. Add_UCH keeps per-name totals in the class's
 * shared us list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Autodesk.AutoCAD;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

using obmevel.psm_knl;

using Autodesk.Civil;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.ApplicationServices;

using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace renrolia
{
    partial class acad_commands
    {
        /// <summary>
        /// Well type names. Both selection methods at the end of this code return only TYPE_KL_20
        /// or TYPE_VG_20.
        /// </summary>
        const string TYPE_KL_15 = "КЛ-15";
        const string TYPE_VG_15 = "ВГ-15";
        const string TYPE_KL_20 = "КЛ-20";
        const string TYPE_VG_20 = "ВГ-20";
        const string TYPE_VD_08 = "ВД-8";
        const string TYPE_INDIV = "индивид.";

        /// <summary>
        /// Public names for kinds of drawing primitive.
        /// </summary>
        public const string PSM_CIR = "CIRCLE";
        public const string PSM_LIN = "LINE";
        public const string PSM_BRF = "BLK_REF";
        public const string PSM_PLY = "POLY";

        const string IKP_CNT = "!ИКП_центр колодца";

        /// <summary>
        /// Russian yes and no answer strings.
        /// </summary>
        public const string YES_RUS = "Да";
        public const string NO_RUS = "Нет";


        /// <summary>
        /// Reads exactly three tab-separated numbers into pnt, for example "10.5\t20\t3.25" gives
        /// (10.5, 20, 3.25) when the current culture uses a comma as its decimal separator. It
        /// returns false when there are not exactly three fields or when any conversion throws, and
        /// pnt is then the origin.
        /// </summary>
        public bool GetPointFromString(string s, out Point3d pnt)
        {
            pnt = new Point3d(0, 0, 0);
            try
            {
                char ch = '\t';
                string[] ss = s.Split(ch);
                if (ss != null)
                    if (ss.Length == 3)
                    {
                        double x, y, z;
                        x = Convert.ToDouble(ss[0].Replace(".", ","));
                        y = Convert.ToDouble(ss[1].Replace(".", ","));
                        z = Convert.ToDouble(ss[2].Replace(".", ","));
                        pnt = new Point3d(x, y, z);
                        return true;
                    }
                return false;
            }
            catch
            {
                return false;
            }
        }        
        /// <summary>
        /// Returns the path chosen in an open-file dialog, or "" when the dialog is not confirmed
        /// with OK.
        /// </summary>
        public string OpenFile()
        {
            System.Windows.Forms.OpenFileDialog saveFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            saveFileDialog1.InitialDirectory = "c:\\";
            saveFileDialog1.Filter = "txt файлы (*.txt)|*.txt|Тектовые файлы (*.*)|*.*";
            // FilterIndex is 1-based, so 2 preselects the all-files filter.
            saveFileDialog1.FilterIndex = 2;
            saveFileDialog1.RestoreDirectory = true;
            bool ok = saveFileDialog1.ShowDialog().Equals(System.Windows.Forms.DialogResult.OK);
            if (ok)
            {
                try
                {
                    return saveFileDialog1.FileName;
                }
                catch
                {
                    return "";
                }
            }
            else return "";
        }

        /// <summary>
        /// Builds a piket chain from the polyline's vertices, using X and Y only, so an arc segment
        /// is seen only through its end vertices. The first vertex creates the head piket and each
        /// later vertex is appended with Add. The chain's ID is set to the polyline handle.
        /// GetPoint2dAt(0) needs at least one vertex.
        /// </summary>
        static public psm_Kernel.piket acadnet_primitive_LoadCoordPolyLine2D(Polyline pl)
        {            
            psm_Kernel.piket polygon = new psm_Kernel.piket(pl.GetPoint2dAt(0).X, pl.GetPoint2dAt(0).Y, null, null, null, null, "");
            int num = pl.NumberOfVertices;
            for (int i = 1; i < num; i++) 
                polygon.Add(new psm_Kernel.piket(pl.GetPoint2dAt(i).X, pl.GetPoint2dAt(i).Y, null, null, null, null, ""));
            polygon.ID = pl.Handle.ToString();
            return polygon;
        }

        /// <summary>
        /// Intersects the entity with the pipe's axis, a line from its start to its end flattened
        /// to Z = 0. OnBothOperands keeps only points that lie on both. It returns the first
        /// intersection found in retPnt; when there is none it returns false and leaves retPnt
        /// unchanged.
        /// </summary>
        public bool CrossP2d(Autodesk.Civil.DatabaseServices.Pipe t, Entity pl, ref Point2d retPnt)
        {                    
            // The intersection is computed on a clone, not on the passed entity.
            Entity e = (Entity)pl.Clone();
            Line l = new Line(new Point3d(t.StartPoint.X, t.StartPoint.Y, 0) , new Point3d(t.EndPoint.X, t.EndPoint.Y, 0));
            Point3dCollection output = new Point3dCollection();
            e.IntersectWith(l, Intersect.OnBothOperands, new Plane(), output, System.IntPtr.Zero, System.IntPtr.Zero);
            if (output.Count > 0)
            {
                retPnt = new Point2d(output[0].X, output[0].Y);
                return true;
            }
            else return false;
        }

        /// <summary>
        /// Returns 0 when the pipe's start lies inside the polyline and 1 when only its end does.
        /// It returns -1 when neither does or when the polygon has fewer than three vertices.
        /// </summary>
        static public int pipeInPolygone(Autodesk.Civil.DatabaseServices.Pipe t, Polyline pl)
        {
            psm_Kernel.piket polygon = acadnet_primitive_LoadCoordPolyLine2D(pl);
            if (polygon.Count() > 2)
            {
                if (polygon.InPolygon(t.StartPoint.X, t.StartPoint.Y))
                    return 0;
                if (polygon.InPolygon(t.EndPoint.X, t.EndPoint.Y))
                    return 1;
            }
            return -1;
        }

        /// <summary>
        /// Returns 0 when the point's X and Y lie inside the polyline, else -1. A polyline with
        /// fewer than three vertices always gives -1.
        /// </summary>
        static public int point_InPolygone(Point3d p, Polyline pl)
        {
            psm_Kernel.piket polygon = acadnet_primitive_LoadCoordPolyLine2D(pl);
            if (polygon.Count() > 2)
                if (polygon.InPolygon(p.X, p.Y))
                    return 0;
            return -1;
        }

        /// <summary>
        /// Sets the elevations of the pipe's start and end to z1 and z2 and keeps their X and Y.
        /// The pipe is reopened for write by ObjectId, and the transaction commits even when
        /// nothing was opened.
        /// </summary>
        static public void acadnet_pipe_edit_pointZ(Autodesk.Civil.DatabaseServices.Pipe t, double z1, double z2)
        {
            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null) return;
            Database db = doc.Database;
            using (Transaction myT = db.TransactionManager.StartTransaction())
            {
                DBObject obj = myT.GetObject(t.ObjectId, OpenMode.ForWrite);
                if (obj != null)
                {

                    Point3d pp1 = (obj as Autodesk.Civil.DatabaseServices.Pipe).StartPoint;
                    Point3d pp2 = (obj as Autodesk.Civil.DatabaseServices.Pipe).EndPoint;
                    (obj as Autodesk.Civil.DatabaseServices.Pipe).StartPoint = new Point3d(pp1.X, pp1.Y, z1);
                    (obj as Autodesk.Civil.DatabaseServices.Pipe).EndPoint = new Point3d(pp2.X, pp2.Y, z2);
                }
                myT.Commit();
            }
        }

        /// <summary>
        /// Adds to the drawing a clone of Source running from p1 to p2, so the new pipe carries the
        /// source's other properties.
        /// </summary>
        static public void acadnet_add_pipe(Autodesk.Civil.DatabaseServices.Pipe Source, Point3d p1, Point3d p2)
        {
            Autodesk.Civil.DatabaseServices.Pipe newPipe = (Autodesk.Civil.DatabaseServices.Pipe)Source.Clone();
            newPipe.StartPoint = p1;
            newPipe.EndPoint = p2;            
            acad_Func.add_Ent(newPipe);
        }

        /// <summary>
        /// Moves the start of the pipe to Setp3d when num is 0; any other num moves the end.
        /// </summary>
        static public void acadnet_pipe_edit_point3d(Autodesk.Civil.DatabaseServices.Pipe t, int num, Point3d Setp3d)
        {
            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null) return;
            Database db = doc.Database;
            using (Transaction myT = db.TransactionManager.StartTransaction())
            {
                DBObject obj = myT.GetObject(t.ObjectId, OpenMode.ForWrite);
                if (obj != null)
                    if (obj is Autodesk.Civil.DatabaseServices.Pipe)
                        if (num == 0)
                            (obj as Autodesk.Civil.DatabaseServices.Pipe).StartPoint = Setp3d;
                        else (obj as Autodesk.Civil.DatabaseServices.Pipe).EndPoint = Setp3d;                    
                myT.Commit();
            }
        }

        /// <summary>
        /// Moves one end of the pipe in plan and keeps that end's own elevation. With createPipe, a
        /// clone first covers the cut-off piece. For example, pipe (0,0,5)-(10,0,3) with num 0 and
        /// Setp2d (4,0) adds (0,0,5)-(4,0,5) and leaves the original as (4,0,5)-(10,0,3).
        /// </summary>
        static public void acadnet_pipe_edit_point(Autodesk.Civil.DatabaseServices.Pipe t, int num, Point2d Setp2d, bool createPipe)
        {
            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null) return;
            Database db = doc.Database;
            using (Transaction myT = db.TransactionManager.StartTransaction())
            {
                DBObject obj = myT.GetObject(t.ObjectId, OpenMode.ForWrite);
                if (obj != null)
                {
                    if (obj is Autodesk.Civil.DatabaseServices.Pipe)
                    {
                        Point3d pp1 = (obj as Autodesk.Civil.DatabaseServices.Pipe).StartPoint;
                        Point3d pp2 = (obj as Autodesk.Civil.DatabaseServices.Pipe).EndPoint;
                        double z1 = pp1.Z;
                        double z2 = pp2.Z;

                        Point3d pnt;
                        if (num == 0)
                        {
                            pnt = new Point3d(Setp2d.X, Setp2d.Y, z1);
                            // The clone must be built before the end point is overwritten, since
                            // it reads the old end.
                            if (createPipe)
                                acadnet_add_pipe(obj as Autodesk.Civil.DatabaseServices.Pipe,
                                (obj as Autodesk.Civil.DatabaseServices.Pipe).StartPoint, pnt);
                            (obj as Autodesk.Civil.DatabaseServices.Pipe).StartPoint = pnt;                            
                        }
                        else
                        {
                            pnt = new Point3d(Setp2d.X, Setp2d.Y, z2);
                            if (createPipe)
                                acadnet_add_pipe(obj as Autodesk.Civil.DatabaseServices.Pipe, pnt,
                                (obj as Autodesk.Civil.DatabaseServices.Pipe).EndPoint);                            
                            (obj as Autodesk.Civil.DatabaseServices.Pipe).EndPoint = pnt;
                        }
                    }
                }
                myT.Commit();
            }
        }

        /// <summary>
        /// Offsets the curve by offx toward the side of pside. Each resulting curve gets color
        /// Color and is appended to the same block table record as the source. idout receives the
        /// id of the last curve appended and stays unchanged when the curve or its block cannot be
        /// opened.
        /// </summary>
        static public void OffsetCurve(ObjectId idpl, Point3d pside, double offx, int Color, ref ObjectId idout)
        {
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Editor ed = doc.Editor;
            using (Autodesk.AutoCAD.DatabaseServices.Transaction myT = doc.TransactionManager.StartTransaction())
            {
                Curve cu = myT.GetObject(idpl, OpenMode.ForRead) as Curve;
                if (cu != null)
                {
                    BlockTableRecord b = myT.GetObject(cu.BlockId, OpenMode.ForWrite) as BlockTableRecord;
                    if (b != null)
                    {
                        // VIEWDIR comes back as a point and is used as a vector for projecting
                        // pside onto the curve's plane.
                        Point3d vp = (Point3d)Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("VIEWDIR");

                        // pside is taken as a UCS point and converted to world coordinates.
                        Point3d ptWnd = pside.TransformBy(ed.CurrentUserCoordinateSystem);
                        // The sign of the offset distance comes from the side of the curve on
                        // which pside lies.
                        double dist = IsRightDirection(cu, ptWnd, vp.GetAsVector()) ? offx : -offx;

                        DBObjectCollection ptColl = cu.GetOffsetCurves(dist);              
                        foreach (Autodesk.AutoCAD.DatabaseServices.DBObject pDBObj in ptColl)
                        {
                            Curve pCurv = pDBObj as Curve;
                            if (pCurv != null)
                            {
                                pCurv.ColorIndex = Color;
                                idout = b.AppendEntity(pCurv);
                                myT.AddNewlyCreatedDBObject(pDBObj, true);
                            }
                        }
                    }                    
                }
                myT.Commit();
            }
        }

        /// <summary>
        /// Returns true when p lies to the right of the curve's direction of travel, seen from the
        /// normal. For a planar curve, p is first projected onto the curve's plane along vDir and
        /// the plane's normal is used; otherwise the normal is the Z axis. For example, line
        /// (0,0)-(10,0) and p = (5,-2): the tangent is X, Z×X = (0,1,0), v = (0,-2,0), dot = -2
        /// &lt; 0, so the result is true.
        /// </summary>
        public static bool IsRightDirection(Curve pCurv, Point3d p, Vector3d vDir)
        {
            Vector3d normal = Vector3d.ZAxis;

            if (pCurv.IsPlanar)
            {
                Plane plane = pCurv.GetPlane();
                normal = plane.Normal;
                p = p.Project(plane, vDir);
            }
            // true extends the curve, so a point beyond its ends still finds a closest point.
            Point3d pt = pCurv.GetClosestPointTo(p, true);

            Vector3d v = p - pt;
            Vector3d v1 = pCurv.GetFirstDerivative(pt);

            if (normal.CrossProduct(v1).DotProduct(v) < 0)
            {
                return true;
            }
            else return false;
        }

        /// <summary>
        /// Appends the pipe's start and end as 2D points to pCnn, skipping any end already equal to
        /// a listed point under IsEqualTo's default tolerance. The duplicate check runs only when
        /// the list already holds two or more points.
        /// </summary>
        public void cnn_Add(Autodesk.Civil.DatabaseServices.Pipe t, ref List<Point2d> pCnn)
        {
            bool addStart = true;
            bool addEnd = true;
            if (pCnn.Count > 1)
            {
                foreach (Point2d p in pCnn)
                {
                    if (p.IsEqualTo(Pnt3dToPnt2d(t.StartPoint)))
                        addStart = false;
                    if (p.IsEqualTo(Pnt3dToPnt2d(t.EndPoint)))
                        addEnd = false;
                }
            }
            if (addStart) pCnn.Add(Pnt3dToPnt2d(t.StartPoint));
            if (addEnd) pCnn.Add(Pnt3dToPnt2d(t.EndPoint));
        }

        /// <summary>
        /// True when the structure's plan position lies inside any polyline in pls. Entities that
        /// are not polylines are skipped, and a null argument gives false.
        /// </summary>
        public bool isZone(List<Entity> pls, Structure col)
        {
            if (pls == null || col == null) return false;
            foreach (Entity e in pls)
            {
                if (e is Polyline)
                {
                    psm_Kernel.piket polygon = acadnet_primitive_LoadCoordPolyLine2D(e as Polyline);
                    if (polygon.InPolygon(col.Position.X, col.Position.Y))
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Adds typeCol to the UCH_SUMM entry named NewName in us, creating that entry at the end
        /// of the list first if no entry has the name. Names are matched with case-sensitive ==.
        /// </summary>
        public void Add_UCH(string NewName, string typeCol)
        {
            UCH_SUMM us_self;

            if (us.Count == 0)
            {
                us_self = new UCH_SUMM(NewName);
                us.Add(us_self);
                us[us.Count - 1].AddSumm(typeCol);
                return;
            }

            for (int i = 0; i < us.Count; i++)
                if (us[i].Name == NewName)
                {
                    us[i].AddSumm(typeCol);
                    return;
                }

            UCH_SUMM us__;
            us__ = new UCH_SUMM(NewName);
            us.Add(us__);
            us[us.Count - 1].AddSumm(typeCol);
        }

        /// <summary>
        /// Flags each structure that has no connected pipes with a red circle of radius 2.
        /// Structures with pipes are checked by Find_Trb_In_Cols, which draws its own magenta
        /// circle. A summary message shows the number of structures checked and flagged, but only
        /// when at least one is flagged.
        /// </summary>
        [CommandMethod("PSM_CIVIL_COLS_CONNECT_COTROL")]
        public void COMM_CIVIL_COLS_CONTROLS_CONNECTION_PIPE()
        {
            List<Structure> colls = get_colodecs();
            List<Pipe> pipes = get_pipes(false);

            int count = 0;

            foreach (Structure col in colls)
            {
                if (col.ConnectedPipesCount == 0)
                {
                    Circle it = new Circle();
                    it.Radius = 2;
                    it.Center = col.Position;
                    it.ColorIndex = 1;
                    acad_Func.add_Ent(it);
                    count++;
                }
                else
                {
                    if (Find_Trb_In_Cols(col, ref pipes)) count++;
                }
            }
            if (count > 0)
                System.Windows.Forms.MessageBox.Show("Проверено " + colls.Count.ToString() + " колодцев " + '\n' +
                    "Ошибок подключений колодцев к трубам: " + count.ToString());
        }

        /// <summary>
        /// Counts the pipes in pps whose start or end lies within 0.1 of the structure's centre in
        /// plan. A pipe whose start matches is counted once, and its end is not tested. When the
        /// count differs from ConnectedPipesCount, a magenta circle of radius 2 is drawn and true
        /// is returned. For example, 2 connected pipes but 3 nearby ends gives 3 ≠ 2 and the
        /// structure is flagged. The list itself is not changed.
        /// </summary>
        public bool Find_Trb_In_Cols(Structure c, ref List<Pipe> pps)
        {
            double tolerance = 0.1;
            int count_connected = 0;
            Point2d p_center = new Point2d(c.Position.X, c.Position.Y);
            int total_connected_pipes = c.ConnectedPipesCount;

            foreach (Pipe p in pps)
            {                
                Point2d ps = new Point2d(p.StartPoint.X, p.StartPoint.Y);
                Point2d pe = new Point2d(p.EndPoint.X, p.EndPoint.Y);
                if (ps.GetDistanceTo(p_center) < tolerance) { count_connected++; continue; }
                if (pe.GetDistanceTo(p_center) < tolerance) count_connected++;
                // Stops scanning once the count exceeds the expected number, since the result can
                // no longer match.
                if (count_connected > total_connected_pipes)
                {
                    break;
                }                
            }

            if (count_connected != total_connected_pipes)
            {
                Circle it = new Circle();
                it.Radius = 2;
                it.ColorIndex = 6;
                it.Center = c.Position;
                acad_Func.add_Ent(it);

                return true;
            }
            else
                return false;
        }        

        /// <summary>
        /// Asks the user to pick one entity and returns null if the pick fails. Otherwise it
        /// returns the list that acad_Func.get_Ents_criteriaByTypeOrColor fills from that entity
        /// with flags true and false.
        /// </summary>
        public List<Entity> get_List_Ents(string msg)
        {
            bool outRes;
            Entity sel_ent = null;
            acad_Func.get_ent(msg, out outRes, out sel_ent);
            if (!outRes) return null;
            List<Entity> ents = new List<Entity>();
            acad_Func.get_Ents_criteriaByTypeOrColor(sel_ent, ref ents, true, false);
            return ents;
        }

        /// <summary>
        /// Returns the text of a DBText or an MText, the latter through get_Mtext with -1 and two
        /// scratch lists whose contents are dropped. Any other entity gives "".
        /// </summary>
        public string getText(Entity e)
        {
            if (e is DBText)
                return (e as DBText).TextString;
            List<string> l1 = new List<string>();
            List<string> l2 = new List<string>();
            if (e is MText)
                return get_Mtext(e as MText, -1, ref l1, ref l2);
            else return "";
        }

        /// <summary>
        /// Collects the text of the entities from get_List_Ents, optionally passed through NormTxt
        /// with '-', and leaves out empty strings. With addText, a DBText of height 1 holding that
        /// text is placed at each source entity's position, even when the text is empty. With sort,
        /// the list is ordered by the default culture-sensitive string comparison.
        /// </summary>
        public List<string> get_List_Text(string msg, bool sort, bool norm, bool addText)
        {
            List<Entity> items = get_List_Ents(msg);
            if (items == null) return null;
            List<string> outStr = new List<string>();
            string ss;
            foreach (Entity e in items)
            {
                ss = getText(e);
                if (norm) ss = NormTxt(ss, '-');
                if (ss != "") outStr.Add(ss);

                if (addText)
                {
                    DBText txt =
                        new DBText()
                        {
                            Position = e is DBText ? (e as DBText).Position : (e as MText).Location,
                            TextString = ss,
                            Height = 1
                        };
                    acad_Func.add_Ent(txt);
                }
            }

            if (sort) outStr.Sort();
            return outStr;
        }
        
        /// <summary>
        /// Returns one tab-separated row of column titles for a well table, ending with a newline.
        /// </summary>
        public string sHeader()
        {
            return "Участок " + '\t' + "Номер" + '\t' + "Марка колодца по грунтовым условиям" + '\t' + "Марка колодца" + '\t' +
                "Полная глубина, мм " + '\t' + "Диаметр колодца, мм" + '\t' + "Глубина лотка, мм" + '\t' +
                "Высота рабочей части, мм" + '\t' + "Высота горловины с перекрытием, мм" + '\t' + "Объем бетона под лоток, м3" + '\t' +
                "Объем бетона на заделку отверстий, м3" + '\t' + "Раб. камера КЛ-20" + '\t' +
                "Раб. камера ВГ-20" + '\t' + "ПП-20" + '\t' + "ПП-20-2" + '\t' + "К-7-1" + '\t' + "К-7-1,5" + '\t' + "К-7-2" + '\t' +
                "К-7-3" + '\t' + "К-7-5" + '\t' + "К-7-7" + '\t' + "К-7-10" + '\t' +
                "ОП-д1" + '\t' + "ОП-1к" + '\t' + "К-1а" + '\t' + "ПВК-8" + '\t' + "Решетка ДБ-2" + '\t' +
                "Люк Т" + '\t' + "Лестница Л-2" + '\t' + "Д1" + '\t' + "лот 1" + '\t' +
                "Д2" + '\t' + "лот 2" + '\t' + "Д3 " + '\t' + "лот 3" + '\t' + "Д4" + '\t' + "лот 4" + '\t' +
                "угол (для 2 подкл.) " + '\t' + "Число подключ." + '\t' + "отм. лот." + '\t' + "отм зем." + '\t' + "X, м" + '\t' + "Y, м" + '\t' + "СЮ, мм" + '\t' +
                "ЗВ, мм" + '\n';
        }

        /// <summary>
        /// Returns the lowest invert elevation among the structure's connected pipes, or 10000 when
        /// none is found. For each pipe it takes the start Z when the start lies within a third of
        /// the structure's diameter from its centre in plan, else the end Z, then subtracts half
        /// the inner diameter, or nothing when IsAxe. It appends one "diameter\televation\t" entry
        /// per pipe. rmm ends as half the last pipe's diameter times 1000, or 0 with IsAxe. For
        /// example, diameter 0.3 and start Z 100.25 give 100.10, rmm 150 and "300\t100.10\t".
        /// </summary>
        public double Get_Min_lotok(Structure col, ref List<string> dimasOtm, ref int rmm, bool IsAxe)
        {
            double rez = 10000;
            for (int i = 0; i < col.ConnectedPipesCount; i++)
            {
                Entity e = acad_Func.get_entByID(col.get_ConnectedPipe(i));
                if (e != null)
                {
                    Autodesk.Civil.DatabaseServices.Pipe p = e as Autodesk.Civil.DatabaseServices.Pipe;
                    double iint = p.InnerDiameterOrWidth/2;
                    if (IsAxe) iint = 0;
                    double dist = Pnt3dToPnt2d(p.StartPoint).GetDistanceTo(Pnt3dToPnt2d(col.Position));
                    double otmH;
                    otmH = p.EndPoint.Z - iint;
                    if (dist < col.DiameterOrWidth / 3) otmH = p.StartPoint.Z - iint;
                    rez = Math.Min(rez, otmH);
                    rmm = (int)(p.InnerDiameterOrWidth * 500);
                    if (IsAxe) rmm = 0;
                    // Format "{0:000.00}" pads to three integer digits, so 5.2 becomes "005.20".
                    dimasOtm.Add(((int)(p.InnerDiameterOrWidth * 1000)).ToString() + '\t' +
                        string.Format("{0:000.00}",otmH) + '\t');
                }
            }
            return rez;
        }

        /// <summary>
        /// Ring heights in descending order; the result lists ring combinations for height h and is
        /// empty when h ≤ 0.
        /// </summary>
        public List<string> G_podborka(double h)
        {
            int[] hg = 
                {
                    1000,
                    700,
                    500,
                    300,
                    200,
                    150,
                    100
                };
            List<string> res = new List<string>();

            if (h > 0)
                AuotoComplectData(h, ref res, hg);
            return res;
        }

        /// <summary>
        /// Takes as many pieces of height hg as fit in H, appends "hgxk+" to kn and subtracts them
        /// from H. For example, H 850 and hg 500 append "500x1+" and leave 350. When no piece fits,
        /// nothing changes.
        /// </summary>
        public void clac_kol(ref int H, ref int hg, ref string kn)
        {
            decimal k = Math.Truncate((decimal)H / hg);
            if (k > 0)
            {
                kn += hg + "x" + k + "+";
                H = H - (int)k * hg;
            }
        }

        /// <summary>
        /// Rounds h to a multiple of 50, with a minimum of 100. Then, for each start index, it
        /// greedily fills the height with pieces from hg[c] downward while more than 50 remains,
        /// and adds each distinct string to Res. For example, 1230 becomes 1250, giving
        /// "1000x1+200x1+", "700x1+500x1+", "500x2+200x1+", "300x4+", "200x6+", "150x8+" and
        /// "100x12+". A remainder of 50 or less is dropped.
        /// </summary>
        public void AuotoComplectData(double h, ref List<string> Res, int[] hg)
        {
            h = Math.Abs(Math.Round(h));
            // Math.Round rounds midpoints to even, so 1225 gives 24.5 → 24 → 1200, while 1275
            // gives 25.5 → 26 → 1300.
            h = Math.Round(h / 50) * 50;
            if (h < 100) h = 100;
            for (int c = 0; c < hg.Length; c++)
            {
                int v_int = (int)h;
                string kn = "";
                int star = c;
                // With G_podborka's table the last piece is 100, so after it the remainder of a
                // multiple of 50 is 0 or 50, and the loop stops inside the array.
                while (v_int > 50)
                { clac_kol(ref v_int, ref hg[star], ref kn); star++; }
                if (kn != "")
                {
                    string b = kn;
                    bool needAdd = (Res.Count == 0 || Res.IndexOf(b) == -1);
                    if (needAdd) Res.Add(b);
                }
            }
        }

        /// <summary>
        /// First tries KL-20: the top is h_lotok - Radius_master + 540, and if it reaches H_ReCover
        /// + H_Kamera_KL_20 the neck is the difference. Otherwise the neck is h_lotok + 400 - (2140
        /// + H_ReCover), and HObrezka is that base's shortfall, returning VG-20. A neck at or below
        /// minGorlo is raised to it, with the rise stored in Nizminus. For example, 3000, 150, 145,
        /// 2000 and 100 give top 3390 and neck 1245, so KL-20 is returned with the rings for 1250.
        /// </summary>
        public string SelectTypeCol_2(int h_lotok, int H_ReCover, int Radius_master, int H_Kamera_KL_20, ref List<string> Hg,
            ref int Hgorl, ref int Nizminus, ref int HObrezka, int minGorlo)
        {
            int otmRabKamClK20_MmFromLotok = h_lotok - Radius_master;
            int otmVerhHor = otmRabKamClK20_MmFromLotok + 540;
            Hgorl = otmVerhHor - (H_Kamera_KL_20 + H_ReCover);
            if (otmVerhHor >= H_ReCover + H_Kamera_KL_20)
            {
                Nizminus = 0;
                if (Hgorl <= minGorlo)
                {
                    Nizminus = minGorlo - Hgorl;
                    Hgorl = minGorlo;
                }

                if (Hgorl > 0)
                {
                    Hg = G_podborka(Hgorl);
                    return TYPE_KL_20;
                }
            }
            double otmVerhHHGorlo = h_lotok + 400;
            int MaxVysGorlaKL20 = (2140 + H_ReCover);
            Hgorl = (int)otmVerhHHGorlo - MaxVysGorlaKL20;
            HObrezka = 0;
            if (otmVerhHHGorlo < MaxVysGorlaKL20) HObrezka = MaxVysGorlaKL20 - (int)otmVerhHHGorlo;
            if (Hgorl <= minGorlo)
            {
                Nizminus = minGorlo - Hgorl;
                Hgorl = minGorlo;
            }
            if (Hgorl > 0)
                Hg = G_podborka(Hgorl);
            return TYPE_VG_20;
        }
        /// <summary>
        /// Uses KL_20 and VG_20 heights of 2140 and 3030, or 2120 and 3010 with isKan. The reserve
        /// is a 145 ring, plus a 176 plate with two necks. KL-20 is returned when the top reaches
        /// VG_20 plus the reserve and the neck stays positive; Hg2 covers the neck minus the plate.
        /// Otherwise VG-20 is returned. For example, h_lotok 2500, radius 200 and one neck give top
        /// 2840 &lt; 3175, then neck 2900 - 2285 = 615 and rings for 600.
        /// </summary>
        public string SelectTypeCol(int h_lotok, ref List<string> Hg1, ref List<string> Hg2, ref int Hgorl,
            bool Is2gorlovina, int Radius_master, bool isKan, ref int Nizminus, ref int HObrezka)
        {
            int KL_20 = 2140, VG_20 = 3030;
            if (isKan)
            {
                KL_20 = 2120;
                VG_20 = 3010;
            }
            int H_kolco = 145;
            int H_plita = 176;
            int H_Rech_perekr;
            if (Is2gorlovina)
                H_Rech_perekr = H_kolco + H_plita;
            else
                H_Rech_perekr = H_kolco;

            int Verh_lotka = h_lotok - Radius_master; // Верх лотка трубы от 0 обреза сооружения
            int Verh_hor = Verh_lotka + 540;
            Hgorl = Verh_hor - (VG_20 + H_Rech_perekr);

            if (Verh_hor >= H_Rech_perekr + VG_20)
            {
                Nizminus = 0;
                if (isKan)
                    if (Hgorl <= 100)
                    {
                        Nizminus = 100 - Hgorl;
                        Hgorl = 100;
                    }
                if (Hgorl > 0)
                {
                    Hg1 = G_podborka(Hgorl);
                    if (Is2gorlovina)
                        Hg2 = G_podborka(Hgorl - H_plita);
                    return TYPE_KL_20;
                }
            }

            // In the VG-20 case, HObrezka is how far h_lotok + 400 falls short of KL_20 + 100 +
            // 145, or 0 when it does not. With isKan, a neck of 100 or less is raised to 100 and
            // the rise is kept in Nizminus.
            Hgorl = h_lotok + 400 - (KL_20 + H_Rech_perekr);

            int levGanic = h_lotok + 400;
            int zn_levGanic = KL_20 + 100 + H_kolco;
            HObrezka = 0;
            if (levGanic < zn_levGanic) HObrezka = zn_levGanic - levGanic;

            if (isKan)
                if (Hgorl <= 100)
                {
                    Nizminus = 100 - Hgorl;
                    Hgorl = 100;
                }
            if (Hgorl > 0)
            {
                Hg1 = G_podborka(Hgorl);
                if (Is2gorlovina)
                    Hg2 = G_podborka(Hgorl - H_plita);
            }
            return TYPE_VG_20;
        }
    }
}
