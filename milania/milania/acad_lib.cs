/*
 * Builds AutoCAD geometry for the rest of the program: block definitions and references, ring,
 * swept and lofted solids, and closed polylines from coordinate lists. CREATE_BLOCK_ELEMENTS calls
 * acadnet_Blocks_AddByName_ to create or find a block definition in the active document, then
 * acadnet_Create_BlockReference to build a reference to it. The solid helpers return new in-memory
 * Solid3d objects and do not add them to any database. Only acadnet_Blocks_AddByName_ opens a
 * transaction, and only Centr_mass adds entities to the drawing, through milevo.acad_Func.add_Ent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;

namespace milania
{
    internal static class acad_lib
    {
        /// <summary>
        /// Always passes filter=false, so the block is created from ents when the name is new and
        /// reused unchanged when it already exists. The reference gets rotation 0 and is only
        /// constructed, not appended to a space. Any exception makes the method return null.
        /// </summary>
        public static BlockReference CREATE_BLOCK_ELEMENTS(Entity[] ents, string BlkName, Point3d pos, double scale = 1)
        {
            try
            {
                ObjectId pblkid = new ObjectId();
                bool ret = acadnet_Blocks_AddByName_(BlkName, ref pblkid, false, ents);
                return acadnet_Create_BlockReference(pblkid, pos, 0, scale);
            }
            catch { return null; }
        }
        public static BlockReference acadnet_Create_BlockReference(ObjectId id, Point3d pos, double rot, double sc)
        {
            try

            {

                BlockReference blref = new BlockReference(pos, id);
                // A zero, negative or 1 scale leaves the default scale factors. For example sc=2
                // gives (2,2,2), while sc=-1 is ignored.
                if (sc != 0 && sc != 1 && sc > 0)
                {
                    blref.ScaleFactors = new Scale3d(sc, sc, sc);
                }
                blref.Rotation = rot;


                return blref;
            }
            catch { return null; }
        }


        /// <summary>
        /// Returns true and sets id when a matching block record is found or created. It returns
        /// false when there is no active document, when bName is null or blank, or when an
        /// exception occurs. In those cases id keeps the caller's value.
        /// </summary>
        public static bool acadnet_Blocks_AddByName_(string bName, ref ObjectId id, bool filter, Entity[] ents)
        {
            bool bRet = false;


            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null) { return false; }
            Database db_jg = doc.Database;
            using (DocumentLock docLock = doc.LockDocument())
            {
                using (Transaction acTrans = db_jg.TransactionManager.StartTransaction())
                {
                    BlockTableRecord btr = new BlockTableRecord();
                    btr.Name = bName;

                    BlockTable acBlkTbl = acTrans.GetObject(db_jg.BlockTableId, (OpenMode.ForWrite)) as BlockTable;
                    // The name check happens after the block table is opened. The transaction is
                    // still committed when the name is blank.
                    if (bName != null && bName.Trim() != "")
                    {
                        try
                        {
                            if (filter)
                            {
                                foreach (ObjectId oid in acBlkTbl)
                                {
                                    DBObject dbo = acTrans.GetObject(oid, OpenMode.ForRead);
                                    if (dbo != null)
                                    {
                                        // This is a substring match, not an exact one. With bName
                                        // "AB", the first record whose name contains "AB" (for
                                        // example "XAB1") is returned, in block table order.
                                        // Nothing is created in this branch.
                                        if (((BlockTableRecord)dbo).Name.IndexOf(bName) != -1)
                                        {
                                            id = oid;
                                            bRet = true;
                                            break;
                                        }
                                    }
                                }
                            }
                            else

                            {
                                // When the name already exists, the existing definition is
                                // returned as it is, and ents is not added to it.
                                if (!acBlkTbl.Has(bName))
                                {
                                    id = acBlkTbl.Add(btr);
                                    acTrans.AddNewlyCreatedDBObject(btr, true);
                                    BlockTable bt = (BlockTable)acTrans.GetObject(db_jg.BlockTableId, (OpenMode.ForWrite));
                                    var btrNew = (BlockTableRecord)acTrans.GetObject(id, OpenMode.ForWrite, false);
                                    foreach (var blkEnt in ents)
                                    {
                                        // The block gets clones, so the caller's entities stay
                                        // outside the database and the caller still owns them.
                                        Entity ent = blkEnt.Clone() as Entity;
                                        btrNew.AppendEntity(ent);
                                        acTrans.AddNewlyCreatedDBObject(ent, true);
                                    }
                                    bRet = true;
                                }
                                else
                                {
                                    id = acBlkTbl[bName];
                                    bRet = true;
                                }
                            }
                        }
                        catch
                        {
                            bRet = false;
                        }


                    }

                    // Commit runs on every path through the name check, including after the catch
                    // sets bRet to false.
                    acTrans.Commit();
                }
            }
            return bRet;
        }


        /// <summary>
        /// Modifies self in place. A clone is rotated by ang radians about the world Z axis through
        /// the origin and united into self. For example, ang=π adds a copy turned half a circle
        /// about the origin.
        /// </summary>
        public static Solid3d SelfCopyAsRotate(Solid3d self, double ang)
        {
            var op = BooleanOperationType.BoolUnite;
            var Cp2 = self.Clone() as Solid3d;

            Cp2.TransformBy(Matrix3d.Rotation(ang, Vector3d.ZAxis, new Point3d(0, 0, 0)));

            self.BooleanOperation(op, Cp2);
            return self;
        }


        public static Solid3d CreateRing(double r1, double r2, double h, double a1 = 0, double a2 = 0, double offZ = 0)
        {
            if (r1 == 0) return null;
            Solid3d retSld = new Solid3d();
            // Because of the Max/Min, the order of r1 and r2 does not matter. For example,
            // (80,100) and (100,80) both give an outer radius of 100 and a hole of radius 80.
            double mainR = Math.Max(r1, r2); double smallR = Math.Min(r1, r2);
            retSld.CreateFrustum(h, mainR, mainR, mainR);

            // The hole, and the angular cuts inside this branch, are made only when r2 is
            // positive. Otherwise the result is a solid cylinder.
            if (r2 > 0)
            {
                Solid3d subSld = new Solid3d();
                subSld.CreateFrustum(h, smallR, smallR, smallR);
                retSld.BooleanOperation(BooleanOperationType.BoolSubtract, subSld);
                if (a1 != a2)
                {
                    double[] A = new double[] { a1, a2 };
                    double[] sign = new double[] { 1, -1 };
                    for (int i = 0; i < A.Length; i++)
                    {
                        double x = mainR * Math.Cos(A[i]);
                        double y = mainR * Math.Sin(A[i]);

                        var n1 = new Vector3d(-sign[i] * x, -sign[i] * y, 0);
                        var pt = new Point3d(sign[i] * x, sign[i] * y, 0);


                        // The plane is built from an origin, a u axis and a v axis. It spans the
                        // radial direction and Z, so it is the vertical plane through the Z axis
                        // at angle A[i]. The sign flip for the second angle reverses the plane's
                        // normal, so the two slices keep opposite sides.
                        var pl = new Plane(pt, n1, Vector3d.ZAxis);

                        retSld.Slice(pl);


                    }
                }


            }
            if (offZ != 0)
            {
                retSld.TransformBy(Matrix3d.Displacement(new Vector3d(0, 0, offZ)));
            }

            return retSld;
        }


        /// <summary>
        /// Reads arr as (x, y, bulge) triples. Leftover values are ignored, so 7 values give 2
        /// vertices. The polyline is always closed.
        /// </summary>
        public static Polyline createfromArr(double[] arr)
        {
            Polyline retPl = new Polyline();

            for (int i = 0; i < arr.Length / 3; i++)
            {
                double x = arr[i * 3 + 0]; double y = arr[i * 3 + 1]; double bat = arr[i * 3 + 2];
                retPl.AddVertexAt(i, new Point2d(x, y), bat, 0, 0);
            }
            var r = retPl.GeometricExtents;
            retPl.Closed = true;
            return retPl;

        }

        public static Solid3d Sweep(Entity Axis, Entity prof)
        {

            Solid3d ret = new Solid3d();

            var so = new SweepOptionsBuilder();
            so.Align = SweepOptionsAlignOption.AlignSweepEntityToPath;

            ret.CreateSweptSolid(prof, Axis, so.ToSweepOptions());

            return ret;
        }
        /// <summary>
        /// Uses a straight path from the origin to (0,0,h), so the profile is extruded along Z by
        /// h.
        /// </summary>
        public static Solid3d Sweep(double h, Entity prof)
        {

            Solid3d ret = new Solid3d();

            var so = new SweepOptionsBuilder();
            so.Align = SweepOptionsAlignOption.AlignSweepEntityToPath;
            Line Axis = new Line(Point3d.Origin, new Point3d(0, 0, h));
            ret.CreateSweptSolid(prof, Axis, so.ToSweepOptions());


            return ret;



        }

        public static Solid3d Loft3d(Entity Prof1, Entity Prof2)
        {
            Solid3d ret = new Solid3d();

            LoftOptionsBuilder Opt = new LoftOptionsBuilder();
            // A ruled loft joins the two sections with straight surfaces. There are no guide
            // curves and no path.
            Opt.Ruled = true;

            Entity[] c = new Entity[] { Prof1, Prof2 };
            ret.CreateLoftedSolid(c, new Entity[] { }, null, Opt.ToLoftOptions());
            return ret;



        }

        /// <summary>
        /// Returns the input points followed by copies with X negated, added in reverse order, so
        /// the result runs around the outline. With 4 input points and an endpoint on X=0, the
        /// result has 7 points.
        /// </summary>
        public static List<Point2d> add_Simetric_Pnts_ByY(List<Point2d> vertex)
        {
            List<Point2d> retLst = new List<Point2d>();
            retLst.AddRange(vertex);
            //create point mirror relative to X axes
            for (int i = vertex.Count - 1; i >= 0; i--)
            {
                Point2d pnt = vertex[i];
                Point2d point2d = new Point2d(-pnt.X, vertex[i].Y);
                bool last = i == vertex.Count - 1;
                bool first = i == 0;
                bool firstLast = first || last;
                // Only the first and last points are skipped, and only when their mirror equals
                // them, meaning they lie on X=0. This avoids a duplicate vertex where the two
                // halves meet.
                if (firstLast)
                {
                    if (vertex[i].Equals(point2d))
                    { continue; }
                }
                {

                    retLst.Add(point2d);
                }

            }

            return retLst;

        }
        /// <summary>
        /// Each point is inserted at index 0, so the vertex order is reversed. The list [A,B,C]
        /// becomes C,B,A. All bulges are 0.
        /// </summary>
        public static Polyline CreatePoly(List<Point2d> vertex, double lev = 0, bool closed = true)
        {
            Polyline retVal = new Polyline();
            foreach (Point2d pnt in vertex)
            {
                retVal.AddVertexAt(0, pnt, 0, 0, 0);
            }
            retVal.Closed = closed;
            retVal.Elevation = lev;
            return retVal;
        }




        /// <summary>
        /// Returns the running mean of vertices 0 through NumberOfVertices-2, starting from vertex
        /// 0. With fewer than 3 vertices the loop does not run, and vertex 0 is returned. Each step
        /// also adds the segment line and a radius-25 circle at its start point to the drawing, in
        /// pl's color.
        /// </summary>
        public static Point3d Centr_mass(Polyline pl)
        {
            int num = pl.NumberOfVertices - 1;

            double d = 2;

            Point3d res = pl.GetPoint3dAt(0);
            for (int i = 0; i < num - 1; i++)
            {
                Point3d pt = pl.GetPoint3dAt(i + 1);
                Line ln = new Line(res, pt);
                // Moving 1/d of the way toward the next vertex, with d starting at 2, keeps res
                // the mean of the vertices seen so far. d=2 gives the midpoint, and d=3 moves a
                // third of the way.
                res = ln.GetPointAtDist(ln.Length / d);
                Entity sl = ln.Clone() as Entity;
                Point3d st = (sl as Line).StartPoint;
                milevo.acad_Func.add_Ent(sl);
                Circle cr = new Circle(st, Vector3d.ZAxis, 25);
                cr.ColorIndex = pl.ColorIndex;

                milevo.acad_Func.add_Ent(cr);
                d++;
            }

            return res;
        }

    }
}
