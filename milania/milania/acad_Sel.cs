/*
 * The PSM_OVS command takes every entity in the drawing, computes their joint bounding box, and
 * sweeps horizontal lines across it one unit apart. On each line it collects the crossings with
 * all entities and marks the leftmost and rightmost with small red circles. The circles are built
 * in memory and handed to add_Ents in one call at the end.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.AutoCAD.Geometry;

using System.Windows;
using System.Windows.Forms;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.DatabaseServices.Filters;
using System.Windows.Interop;
using System.Windows.Controls;

using obmevel.psm_knl;

namespace milania
{
    static class psm_ovs
    {
        /// <summary>
        /// Entities that get_obj_ByID does not return are skipped. If none is found, the minima
        /// stay at double.MaxValue and the maxima at double.MinValue.
        /// </summary>
        public static Extents2d getRange(ObjectId[] ids, Document doc)
        {
            double minX = double.MaxValue;
            double minY = double.MaxValue;
            double maxX = double.MinValue;
            double maxY = double.MinValue;

            foreach (ObjectId oid in ids)
            {
                Entity ent = null;
                milevo.acad_Func.get_obj_ByID(oid, doc, ref ent);
                if (ent != null)
                {
                    Extents3d ext = ent.GeometricExtents;
                    maxX = Math.Max(maxX, ext.MaxPoint.X);
                    minX = Math.Min(minX, ext.MinPoint.X);
                    maxY = Math.Max(maxY, ext.MaxPoint.Y);
                    minY = Math.Min(minY, ext.MinPoint.Y);
                }
            }
            return new Extents2d(minX, minY, maxX, maxY);
        }
    }
    
    public class acad_cmd
    {
        [CommandMethod("PSM_OVS")]
        public void COMMM_OVS()
        {
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;


            PromptSelectionResult pr = doc.Editor.SelectAll();
            if (pr.Status != PromptStatus.OK || pr.Value == null) return;

            Extents2d r = psm_ovs.getRange(pr.Value.GetObjectIds(), doc);

            List<Autodesk.AutoCAD.DatabaseServices.Entity> lns = new List<Autodesk.AutoCAD.DatabaseServices.Entity>();

           
            double step = 1;

            // Lines start at the bottom edge and step by one drawing unit while y stays within the
            // box, so a box from y = 0 to 3.5 gives lines at 0, 1, 2 and 3.
            for (double y = r.MinPoint.Y; y <= r.MaxPoint.Y; y += step)
            {
                List<Point3d> cross = new List<Point3d>();

                Line l = new Line();
                l.StartPoint = new Point3d(r.MinPoint.X, y, 0);
                l.EndPoint = new Point3d(r.MaxPoint.X, y, 0);

                // get crossPoints

                foreach (ObjectId oid in pr.Value.GetObjectIds())
                {

                    // Every entity is fetched again for each scan line, so the work grows with the
                    // number of entities times the number of lines.
                    Entity ent = null;
                    milevo.acad_Func.get_obj_ByID(oid, doc, ref ent);


                    Point3dCollection pnts = new Point3dCollection();
                    if (milevo.acad_Func.cross_ent_pnts(l, ent, ref pnts))
                    { foreach (Point3d p3 in pnts) { cross.Add(p3); } }



                }

                // Fewer than two crossings cannot span an extent, so that line gets no marks.
                if (cross.Count <= 1) continue;
                // Only the extreme X values are kept, and crossings in between are ignored.
                double x1 = cross[0].X, x2 = cross[0].X;
                foreach (var p3 in cross)
                {
                    x2 = Math.Max(x2, p3.X);
                    x1 = Math.Min(x1, p3.X);
                }


                Autodesk.AutoCAD.DatabaseServices.Circle cr = new Circle();

                cr.Radius = 0.1;
                cr.Center = new Point3d(x1, cross[0].Y, 0);
                // Colour index 1 is red in the AutoCAD Color Index.
                cr.ColorIndex = 1;
                lns.Add(cr);
                Autodesk.AutoCAD.DatabaseServices.Circle cr1 = new Circle();
                cr1.Radius = 0.1;
                cr1.ColorIndex = 1;
                cr1.Center = new Point3d(x2, cross[0].Y, 0);
                lns.Add(cr1);

            }

            milevo.acad_Func.add_Ents(lns, false);
        }

       



    }
    
}
