// Stand-in for the host API (not the real host): ellipses, splines and 2D polylines, drawn as chains of
// straight pieces (an ellipse by 64 pieces per turn, a spline through its fit points).
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Ellipse : Curve
    {
        Point3d center; Vector3d normal = Vector3d.ZAxis, majorAxis = Vector3d.XAxis;
        double radiusRatio = 1, startAngle, endAngle = 2 * Math.PI;
        public Ellipse() { }
        public Ellipse(Point3d center, Vector3d unitNormal, Vector3d majorAxis, double radiusRatio, double startAngle, double endAngle) =>
            Set(center, unitNormal, majorAxis, radiusRatio, startAngle, endAngle);
        public void Set(Point3d center, Vector3d unitNormal, Vector3d majorAxis, double radiusRatio, double startAngle, double endAngle)
        {
            W();
            this.center = center; normal = unitNormal; this.majorAxis = majorAxis; this.radiusRatio = radiusRatio;
            this.startAngle = startAngle; this.endAngle = Math.Abs(endAngle - startAngle) < 1e-12 ? startAngle + 2 * Math.PI : endAngle;
        }
        public Point3d Center { get => center; set { W(); center = value; } }
        public double MajorRadius => majorAxis.Length;
        public double MinorRadius => majorAxis.Length * radiusRatio;
        public override bool Closed => Math.Abs(endAngle - startAngle - 2 * Math.PI) < 1e-9;
        internal override IList<Seg> Segs()
        {
            var minor = normal.GetNormal().CrossProduct(majorAxis) * radiusRatio;
            double sweep = CurveMath.Norm(endAngle - startAngle); if (sweep < 1e-12) sweep = 2 * Math.PI;
            int n = Math.Max(4, (int)Math.Ceiling(64 * sweep / (2 * Math.PI)));
            var p = Enumerable.Range(0, n + 1).Select(i => { double a = startAngle + sweep * i / n; return center + majorAxis * Math.Cos(a) + minor * Math.Sin(a); }).ToList();
            return p.Zip(p.Skip(1), (a, b) => new Seg(a, b, 0)).ToList();
        }
        internal override void Transform(Matrix3d m) { center = m.Apply(center); majorAxis = m.Apply(majorAxis); normal = m.Apply(normal); }
        internal override string DxfName => "ELLIPSE";
    }

    public class Spline : Curve
    {
        internal List<Point3d> fitPoints = new List<Point3d>();
        public Spline() { }
        /// <summary>
        /// The order and fitTolerance arguments are ignored in this stub, and the curve is drawn as
        /// straight pieces through the fit points. AutoCAD builds a smooth spline of that order,
        /// fitted within that tolerance.
        /// </summary>
        public Spline(Point3dCollection fitPoints, int order, double fitTolerance) { this.fitPoints.AddRange(fitPoints); }
        /// <summary>
        /// This stub answers the control-point queries with the fit points. In AutoCAD, the control
        /// points of a fitted spline generally differ from its fit points in both number and
        /// position.
        /// </summary>
        public int NumControlPoints => fitPoints.Count;
        public Point3d GetControlPointAt(int index) => fitPoints[index];
        public void InsertFitPointAt(int index, Point3d point) { W(); fitPoints.Insert(index, point); }
        internal override IList<Seg> Segs() => fitPoints.Count == 1 ? new[] { new Seg(fitPoints[0], fitPoints[0], 0) } : fitPoints.Zip(fitPoints.Skip(1), (a, b) => new Seg(a, b, 0)).ToList();
        internal override void Transform(Matrix3d m) => fitPoints = fitPoints.Select(m.Apply).ToList();
        internal override string DxfName => "SPLINE";
    }

    /// <summary>An old-style 2D polyline: straight segments through its points.</summary>
    public class Polyline2d : Curve
    {
        internal List<Point3d> points = new List<Point3d>();
        bool closed;
        public override bool Closed { get => closed; set { W(); closed = value; } }
        internal override IList<Seg> Segs()
        {
            var r = points.Zip(points.Skip(1), (a, b) => new Seg(a, b, 0)).ToList();
            if (closed && points.Count > 1) r.Add(new Seg(points.Last(), points[0], 0));
            return r.Count > 0 ? r : throw new Exception(ErrorStatus.InvalidInput, "polyline has no segments");
        }
        internal override void Transform(Matrix3d m) => points = points.Select(m.Apply).ToList();
        internal override string DxfName => "POLYLINE";
        internal override string ClassName => "AcDb2dPolyline";
    }
}
