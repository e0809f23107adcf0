/*
 * Geometry helpers for AutoCAD entities: build a square polyline, turn a polyline into a region,
 * and turn a region's boundary loops back into closed polylines stored in a Figura's pls list.
 * BoolSubstrackt ties these together by intersecting copies of two regions and handing the result
 * to CreatePolyLinesFromRegion.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;


namespace cartogramma_Earth_AutoCAD
{
    public static class acadfunc
    {
        /// <summary>
        /// Квадрат
        /// </summary>
        public static Polyline quadro(double x, double y, double s)
        {
            // Closed square with corner (x, y) and side s; for example (0, 0, 10) gives the
            // corners (0,0), (0,10), (10,10) and (10,0) in that order.
            Polyline pl = new Polyline();
            pl.AddVertexAt(0, new Point2d(x, y), 0, 0, 0);
            pl.AddVertexAt(1, new Point2d(x, y + s), 0, 0, 0);
            pl.AddVertexAt(2, new Point2d(x + s, y + s), 0, 0, 0);
            pl.AddVertexAt(3, new Point2d(x + s, y), 0, 0, 0);
            pl.Closed = true;

            return pl;
        }

        /// <summary>
        /// Works on clones, so reg1 and reg2 stay unchanged. The subtraction only tests whether the
        /// boolean operation succeeds, and its result is disposed. An exception in either step
        /// returns false before anything is added to fg.
        /// </summary>
        public static bool BoolSubstrackt(Region reg1, Region reg2, Figura fg)
        {
            Region reg11, reg22;

            reg11 = reg1.Clone() as Region;
            reg22 = reg2.Clone() as Region;
            try
            {
                reg22.BooleanOperation(BooleanOperationType.BoolSubtract, reg11);
                reg11.Dispose();
                reg22.Dispose();
            }
            catch
            {
                reg11.Dispose();
                reg22.Dispose();
                return false;
            }
            reg11 = reg1.Clone() as Region;
            reg22 = reg2.Clone() as Region;
            try
            {
                // The intersection result replaces reg22 in place; its loops are then added to fg
                // in colour index 5.
                reg22.BooleanOperation(BooleanOperationType.BoolIntersect, reg11);
            }
            catch
            {
                reg11.Dispose();
                reg22.Dispose();

                return false;
            }
            CreatePolyLinesFromRegion(reg22, ref fg, 5);
            reg11.Dispose();
            reg22.Dispose();
            return true;
        }

        /// <summary>
        /// Конвертировать полилинию в регион
        /// </summary>
        public static Region Polyline_To_Region(Polyline pl)
        {
            if (pl == null) return null;
            else
            {
                DBObjectCollection objs = new DBObjectCollection();
                objs.Add(pl);
                // CreateFromCurves builds regions from the closed curve; the first one is cloned
                // and returned, so the caller gets its own copy.
                DBObjectCollection polyRegion = Region.CreateFromCurves(objs);

                Region r = polyRegion[0] as Region;
                return r.Clone() as Region;
            }
        }

        public static void CreatePolyLinesFromRegion(Region reg, ref Figura fg, int color = 256)
        {
            if (!reg.IsNull)
            {
                // Each boundary loop of each face becomes one closed polyline made from its
                // vertices' X and Y with zero bulge, so curved edges come out as straight
                // segments. The default colour 256 is AutoCAD's ByLayer.
                using (Autodesk.AutoCAD.BoundaryRepresentation.Brep acBrep = new Autodesk.AutoCAD.BoundaryRepresentation.Brep(reg))
                {
                    foreach (Autodesk.AutoCAD.BoundaryRepresentation.Face acFace in acBrep.Faces)
                    {
                        foreach (Autodesk.AutoCAD.BoundaryRepresentation.BoundaryLoop acBoun in acFace.Loops)
                        {
                            int i = 0;
                            Polyline pl = new Polyline();
                            foreach (Autodesk.AutoCAD.BoundaryRepresentation.Vertex acVer in acBoun.Vertices)
                            {
                                pl.AddVertexAt(i++, new Point2d(acVer.Point.X, acVer.Point.Y), 0, 0, 0);
                            }
                            pl.Closed = true;
                            pl.ColorIndex = color;

                            if (fg != null)
                                fg.pls.Add(pl);
                        }
                    }
                }
            }
        }
    }
}
