using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace milevo
{
    /// <summary>
    /// A soil layer met by a borehole line of a geological section: its hatch, its label number,
    /// the place of its soil name and the name.
    /// </summary>
    public class GEO_SLOY
    {
        public Hatch zal;
        public double num;
        public Point2d posName;
        public string soil;

        public GEO_SLOY(Hatch zal, double num, Point2d posName, string soil)
        {
            this.zal = zal;
            this.num = num;
            this.posName = posName;
            this.soil = soil;
        }

        public double Top { get { return zal.GeometricExtents.MaxPoint.Y; } }
        public double Bottom { get { return zal.GeometricExtents.MinPoint.Y; } }
    }

    /// <summary>
    /// A borehole of a geological section: its number, its wellhead level and the layers its line
    /// crosses.
    /// </summary>
    public class GEO_SKV
    {
        public int num;
        public double ustye;
        public List<GEO_SLOY> gsl = new List<GEO_SLOY>();

        public GEO_SKV(double ustye)
        {
            this.ustye = ustye;
        }

        /// <summary>
        /// Draws the borehole column at x: under a "number:wellhead" title, one w wide cell per
        /// layer at the layer's own levels, filled with its hatch pattern at hatchScale, and the
        /// layer number and soil name right of it, texts h high.
        /// </summary>
        public void CreateImage(double w, double h, double hatchScale, double x)
        {
            if (gsl.Count == 0) return;
            gsl.Sort((a, b) => b.Top.CompareTo(a.Top));
            List<Entity> ents = new List<Entity>();
            ents.Add(text(num.ToString() + ":" + ustye.ToString(), x, gsl[0].Top + h, h));
            foreach (GEO_SLOY s in gsl)
            {
                Polyline cell = new Polyline();
                cell.AddVertexAt(0, new Point2d(x, s.Top), 0, 0, 0);
                cell.AddVertexAt(1, new Point2d(x + w, s.Top), 0, 0, 0);
                cell.AddVertexAt(2, new Point2d(x + w, s.Bottom), 0, 0, 0);
                cell.AddVertexAt(3, new Point2d(x, s.Bottom), 0, 0, 0);
                cell.Closed = true;
                ObjectId cellId = acad_Func.add_Ent(cell);

                Hatch fill = new Hatch();
                fill.SetHatchPattern(s.zal.PatternType, s.zal.PatternName);
                fill.PatternScale = hatchScale;
                ObjectId fillId = acad_Func.add_Ent(fill);
                acad_Func.acadnet_Hath_LoopsObj_ByID(fillId, cell, HatchLoopTypes.Outermost);

                ents.Add(text(s.num.ToString() + " " + s.soil, x + w + h, (s.Top + s.Bottom) / 2, h));
            }
            acad_Func.add_Ents(ents);
        }

        static DBText text(string s, double x, double y, double h)
        {
            DBText t = new DBText();
            t.SetDatabaseDefaults();
            t.TextString = s;
            t.Height = h;
            t.Position = new Point3d(x, y, 0);
            return t;
        }
    }
}
