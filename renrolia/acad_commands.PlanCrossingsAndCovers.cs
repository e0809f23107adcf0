/*
 * Adds AutoCAD and Civil 3D commands for marking pipe crossings on plan, moving cover blocks onto
 * structures and turning blocks by 180 degrees. It also holds helpers that compute a structure's
 * rotation angle and read the marker points inside cover blocks. The crossing command sorts pipes
 * into two groups by network name and intersects every pair across the groups. For each hit it
 * builds a red circle and a multileader, then adds all of them in one call at the end. The
 * interactive commands repeat pick-and-replace loops: they clone the picked object, change the
 * clone, add it, then delete the original.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using System;
using System.Collections.Generic;
using psm_atm;
using Pipe = Autodesk.Civil.DatabaseServices.Pipe;
using Part = Autodesk.Civil.DatabaseServices.Part;
using Structure = Autodesk.Civil.DatabaseServices.Structure;



namespace renrolia
{
    partial class acad_commands
    {

        #region _пересечн крск К2

        /// <summary>
        /// 22.01.21 Пересечение сетей
        /// </summary>
        [CommandMethod("PSM_CIVIL_PERES_PLAN")]
        public void COMM_CIVIL_PERES_MLEADER_CROSS_PIPE()
        {
            // Pipes in a network whose name contains the substring go to k2 and all others go to
            // ns, so crossings are only tested between the two groups, never within one; 3 k2
            // pipes and 4 others give 12 tests.
            List<Pipe> Pipes = this.get_pipes(false);

            List<Pipe> k2 = new List<Pipe>();
            List<Pipe> ns = new List<Pipe>();
            for (int i = 0; i < Pipes.Count; i++)
            {
                Pipe p = Pipes[i];
                if (p.NetworkName.IndexOf("К2_ОС") != -1) k2.Add(p);
                else ns.Add(p);
            }
            Pipes.Clear();

            List<Entity> ents = new List<Entity>();

            foreach (Pipe ns1 in k2)
            {
                foreach (Pipe ns2 in ns)
                {
                    Point3d p = new Point3d();
                    // cross_ent_pnt writes the intersection into p and returns true only on a hit;
                    // each hit adds a 0.25 radius circle plus a leader labelled with the other
                    // pipe's network name.
                    if (acad_Func.cross_ent_pnt(ns1, ns2, ref p))
                    {
                        Circle c = new Circle();
                        c.Center = p;
                        c.Radius = 0.25;
                        c.ColorIndex = 1;
                        ents.Add(c);
                        MLeader ml = this.CreateML(ns2.NetworkName, 0, p);
                        if (ml != null) ents.Add(ml);
                    }
                }
            }
            // Entities are collected first and added together, so nothing is written while the
            // pipe lists are still being scanned.
            acad_Func.add_Ents(ents, "");
        }
        public MLeader CreateML(string txt, double h, Point3d pos)
        {
            // Builds an MText multileader whose text sits 1 unit right and 1 unit down from pos,
            // with its arrow at pos; both points are put on Z = 0.
            MLeader ml = new MLeader();
            ml.SetDatabaseDefaults();
            ml.ContentType = ContentType.MTextContent;
            MText mt = new MText();
            mt.SetDatabaseDefaults();
            mt.Width = 5;
            mt.Height = 1.5;
            mt.SetContentsRtf(txt);
            mt.Location = new Point3d(pos.X + 1, pos.Y - 1, 0);
            ml.MText = mt;
            ml.LandingGap = 0.2;
            ml.AddLeaderLine(new Point3d(pos.X, pos.Y, 0));
            return ml;
        }
        #endregion

        /// <summary>
        /// 7.09.17 запрос одного графического обьекта
        /// </summary>
        public static ObjectId get_ent(string msg, out bool ret, out Entity ent)
        {
            // Any exception, such as one raised by a cancelled or unusable pick, is swallowed,
            // leaving ret false, ent null and ID empty for the caller to check.
            ret = false;
            ObjectId ID = new ObjectId();
            Autodesk.AutoCAD.DatabaseServices.Database acDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            ent = null;
            using (Transaction acTrans = acDb.TransactionManager.StartTransaction())
            {
                try
                {
                    PromptEntityOptions peo = new PromptEntityOptions("\n" + msg);
                    // The pick result is not checked before GetObject, so a failed prompt is
                    // handled only through the catch.
                    PromptEntityResult per = Application.DocumentManager.MdiActiveDocument.Editor.GetEntity(peo);
                    Entity EntObj = acTrans.GetObject(per.ObjectId, OpenMode.ForRead) as Entity;
                    ID = EntObj.ObjectId;
                    ent = EntObj;
                    acTrans.Commit();
                    ret = true;
                }
                catch
                {
                }
            }
            return ID;
        }

        /// <summary>
        /// 28.11.17 отметка по крышке колодца
        /// </summary>
        [CommandMethod("PSM_COVER_PNT")]
        public void COMM_COVER_PNT()
        {
            // The loop repeats until a pick fails or a cast throws; either one ends the command.
            while (true)
            {
                Entity cover = null;
                bool ret = false;
                acad_Func.get_ent("Укажите крышку", out ret, out cover);
                if (!ret) return;
                Entity kol = null;
                acad_Func.get_ent("Укажите колодец", out ret, out kol);
                if (!ret) return;
                try
                {
                    // Casting the clone to BlockReference and kol to Structure throws for other
                    // types, which the catch turns into a return. The clone takes the structure's
                    // position before it is added, and the original is deleted afterwards.
                    Entity cover1= (Entity)cover.Clone();
                    ((BlockReference)cover1).Position = ((Structure)kol).Position;
                    acad_Func.add_Ent(cover1);
                    acad_Func.ent_delete(cover.ObjectId);                    
                }
                catch { return; }                
            }
        }

        /// <summary>
        /// 16.05.17 определение типа колодца по кол-ву вариантов 
        /// </summary>
        [CommandMethod("PSM_CIVIL_VDS_COL_TYPE")]
        public void COMM_KAN_CALC_TYPE()
        {
            // The four commands differ only in the four flags passed to the shared COMM_CALC_TYPE.
            COMM_CALC_TYPE(true, false, true, true);
        }
        [CommandMethod("PSM_CIVIL_KAN_COL_TYPE")]
        public void COMM_VDS_CALC_TYPE()
        {
            COMM_CALC_TYPE(false, true, true, false);
        }

        [CommandMethod("PSM_CIVIL_VDS_COL_TYPE_PIPE_AXIS")]
        public void COMM_KAN_CALC_TYPE_AXE()
        {
            COMM_CALC_TYPE(true, false, false, true);
        }
        [CommandMethod("PSM_CIVIL_KAN_COL_TYPE_PIPE_AXIS")]
        public void COMM_VDS_CALC_TYPE_AXE()
        {
            COMM_CALC_TYPE(false, true, false, false);
        }

        [CommandMethod("PSM_ROT_PI")]
        public void COMM_ENT_ROT_180() 
        {
            bool ret;
            Entity ent = null;
            while (true)
            {
                acad_Func.get_ent("Укажите элемент", out ret, out ent);
                if (!ret) return;
                // Picks that are not block references are skipped without ending the loop.
                if (!(ent is BlockReference)) continue;
                BlockReference bl = (BlockReference)ent.Clone();
                // A thick circle of radius 3 is left at the block's insertion point to mark the
                // pivot of the turn.
                Circle c = new Circle(bl.Position, Vector3d.ZAxis, 3);
                c.LineWeight = LineWeight.LineWeight070;
                c.ColorIndex = 82;
                acad_Func.add_Ent(c);
                // The clone is turned by π about its own position, added, and the original is then
                // deleted.
                this.acadnet_Primitive_Rotate_blk(ref bl, Math.PI, bl.Position);                
                acad_Func.add_Ent(bl);
                acad_Func.ent_delete(ent.ObjectId);
            }
        }



        /// <summary>
        /// 11.06.17 Угол поворота
        /// </summary>
        public double CalcAngel(Structure col, Pipe t1, Pipe t2)
        {
            // With one connected pipe, the angle of the first direction from Get3HarPnt is turned
            // into degrees and shifted by 90. Structures with no pipes or more than two get 0.
            if (col.ConnectedPipesCount == 1)
            {
                Point2d[] pd1 = this.Get3HarPnt(col, t1, t2);
                double a1 = MyAng(pd1[1], pd1[0]);
                return (a1 * 180 / Math.PI + 90);
            }
            else if (col.ConnectedPipesCount == 2)
            {
                Point2d[] pd1 = this.Get3HarPnt(col, t1, t2);
                double a1 = MyAng(pd1[1], pd1[0]);
                double a2 = MyAng(pd1[1], pd1[2]);
                // With two pipes, the result is the bisector of the two directions: a1 = 0 and a2
                // = π/2 give b1 = π/2 and b2 = π/4, which returns 45 degrees.
                double b1 = Math.Abs(a1 - a2);
                double b2 = Math.Min(a2, a1) + b1 / 2;
                return (b2*180/Math.PI);
            }
            return 0;
        }

        /// <summary>
        /// 12.06.17 канализационные колодцы
        /// </summary>
        public BlockReference FindMyCover(Structure col, List<Entity> ents)
        {
            if (ents == null) return null;
            // Returns the first block whose insertion point is within 0.01 of the structure on
            // both X and Y; Z is ignored.
            foreach (Entity ent in ents)
            {
                if (ent is BlockReference)
                {
                    BlockReference br = (BlockReference)ent;
                    Point3d p = br.Position;
                    if (Math.Abs(col.Position.X - p.X) <= 0.01)
                        if (Math.Abs(col.Position.Y - p.Y) <= 0.01)
                        {
                            return br;
                        }
                }
            }

            return null;
        }

        /// <summary>
        /// 12.06.17 вычисление колодцев Рельефа или лука-оси для кольца
        /// </summary>
        public bool GetPointCover(int[] colorindex, DBObject obj,ref Point3d p,ref int c)
        {
            // c is set to the object's color even when false is returned. colorindex must hold at
            // least two entries.
            c = ((Entity)obj).ColorIndex;            
            if ((c != colorindex[0]) && (c != colorindex[1])) return false;
            // Only circles and ellipses of the two colors give a point: their center.
            if (obj is Circle)
            {
                p = ((Circle)obj).Center;
                return true;
            }
            else if (obj is Ellipse)
            {
                p = ((Ellipse)obj).Center;
                return true;
            }
            return false;            
        }

        /// <summary>
        /// 22.11.17 координаты Рельефа и лука оси
        /// </summary>
        public bool getpointZem12(BlockReference cover,ref Point3d zemLuk,ref Point3d zemResh,Autodesk.Civil.DatabaseServices.Surface pov)
        {            
            DBObjectCollection elements = new DBObjectCollection();
            // Explode puts copies of the block's parts into elements, each transformed by the
            // block; the block itself is left unchanged.
            cover.Explode(elements);
            
            int i1 = 0;

            foreach (DBObject ob in elements)
            {
                // A color 5 marker sets zemResh and a color 82 marker sets zemLuk, each with Z
                // taken from the surface at that XY point.
                int[] colorindex = new int[] { 5, 82 };
                int c = 0;
                Point3d p= new Point3d(0,0,0);
                if (this.GetPointCover(colorindex, ob, ref p, ref c))
                {
                    double h = 0;
                    if (c == 5)
                    {
                        this.getH_formSurface(out h, pov, p.X, p.Y);
                        zemResh = new Point3d(p.X, p.Y, h);
                        i1 += 1;
                    }
                    if (c == 82)
                    {
                        this.getH_formSurface(out h, pov, p.X, p.Y);
                        zemLuk = new Point3d(p.X, p.Y, h);
                        i1 += 1;
                    }
                }
                // The count goes up for any match, so two markers of the same color also reach 2;
                // in that case the later one wins and the other point stays as the caller passed
                // it.
                if (i1 == 2) { break; }
            }
            if (i1 == 2) { return true; }
            return false;
        }
    }
}
