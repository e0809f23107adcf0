// Stand-in for the host API (not the real host): entities and curves with computed geometry.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum LineWeight
    {
        ByLayer = -1, ByBlock = -2, ByLineWeight = -3,
        LineWeight015 = 15, LineWeight025 = 25, LineWeight030 = 30, LineWeight040 = 40, LineWeight050 = 50, LineWeight070 = 70,
    }

    public enum Intersect { OnBothOperands = 0, ExtendThis = 1, ExtendArgument = 2, ExtendBoth = 3 }

    public struct Extents3d
    {
        public Point3d MinPoint { get; private set; }
        public Point3d MaxPoint { get; private set; }
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
        internal void AddPoint(Point3d p)
        {
            MinPoint = new Point3d(Math.Min(MinPoint.X, p.X), Math.Min(MinPoint.Y, p.Y), Math.Min(MinPoint.Z, p.Z));
            MaxPoint = new Point3d(Math.Max(MaxPoint.X, p.X), Math.Max(MaxPoint.Y, p.Y), Math.Max(MaxPoint.Z, p.Z));
        }
        internal static Extents3d Of(IEnumerable<Point3d> pts)
        {
            var l = pts.ToList();
            if (l.Count == 0) throw new Exception(ErrorStatus.InvalidExtents);
            var e = new Extents3d(l[0], l[0]);
            foreach (var p in l) e.AddPoint(p);
            return e;
        }
        public override string ToString() => "(" + MinPoint + "," + MaxPoint + ")";
    }

    public struct Extents2d
    {
        public Point2d MinPoint { get; }
        public Point2d MaxPoint { get; }
        public Extents2d(Point2d min, Point2d max) { MinPoint = min; MaxPoint = max; }
        public Extents2d(double minX, double minY, double maxX, double maxY) : this(new Point2d(minX, minY), new Point2d(maxX, maxY)) { }
    }

    /// <summary>A drawable object with layer, colour and line properties.</summary>
    public abstract class Entity : DBObject
    {
        string layer = "0", linetype = "ByLayer", material = "ByLayer";
        Color color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        LineWeight lineWeight = LineWeight.ByLayer;
        Transparency transparency;
        bool visible = true;

        public string Layer { get => layer; set { W(); layer = value; } }
        public string Linetype { get => linetype; set { W(); linetype = value; } }
        public string Material { get => material; set { W(); material = value; } }
        public Color Color { get => color; set { W(); color = value; } }
        public int ColorIndex { get => color.ColorIndex; set { W(); color = Color.FromColorIndex(ColorMethod.ByAci, (short)value); } }
        public LineWeight LineWeight { get => lineWeight; set { W(); lineWeight = value; } }
        public Transparency Transparency { get => transparency; set { W(); transparency = value; } }
        public bool Visible { get => visible; set { W(); visible = value; } }
        public ObjectId BlockId => ownerId;
        internal void CopyProps(Entity e) { layer = e.layer; color = e.color; linetype = e.linetype; lineWeight = e.lineWeight; }

        /// <summary>Current layer and by-layer properties of the (working) database.</summary>
        public void SetDatabaseDefaults() => SetDatabaseDefaults(db ?? HostApplicationServices.WorkingDatabase);
        public void SetDatabaseDefaults(Database database)
        {
            W();
            layer = database?.CurrentLayerName ?? "0";
            linetype = "ByLayer";
            color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
            lineWeight = LineWeight.ByLayer;
        }

        internal virtual IEnumerable<Point3d> ExtentPoints() => Enumerable.Empty<Point3d>();
        public Extents3d GeometricExtents => Extents3d.Of(ExtentPoints());

        /// <summary>Moves, turns and scales the entity's geometry.</summary>
        public void TransformBy(Matrix3d m) { W(); Transform(m); }
        internal abstract void Transform(Matrix3d m);

        /// <summary>Adds the entity's simpler parts (not in the database) to the collection.</summary>
        public void Explode(DBObjectCollection entitySet)
        {
            var parts = ExplodeParts();
            if (parts == null) throw new Exception(ErrorStatus.NotApplicable);
            foreach (var p in parts) entitySet.Add(p);
        }
        internal virtual IEnumerable<Entity> ExplodeParts() => null;

        /// <summary>Segments the entity consists of, for intersections (empty for entities without curves).</summary>
        internal virtual IList<Seg> IntersectSegs() => ExplodeParts()?.SelectMany(e => e.IntersectSegs()).ToList() ?? new List<Seg>();
        internal virtual bool Extendable => false;

        public void IntersectWith(Entity entityPointer, Intersect intersectType, Point3dCollection points, IntPtr thisGraphicSystemMarker, IntPtr otherGraphicSystemMarker) =>
            IntersectWith(entityPointer, intersectType, null, points, thisGraphicSystemMarker, otherGraphicSystemMarker);
        public void IntersectWith(Entity entityPointer, Intersect intersectType, Point3dCollection points, long thisGraphicSystemMarker, long otherGraphicSystemMarker) =>
            IntersectWith(entityPointer, intersectType, null, points, IntPtr.Zero, IntPtr.Zero);
        /// <summary>
        /// projectionPlane and both graphic-system markers are ignored here, and the segments are
        /// intersected as they lie in world XY. AutoCAD instead projects both entities onto the
        /// given plane before intersecting them.
        /// </summary>
        public void IntersectWith(Entity entityPointer, Intersect intersectType, Plane projectionPlane, Point3dCollection points, IntPtr thisGraphicSystemMarker, IntPtr otherGraphicSystemMarker)
        {
            bool extThis = intersectType == Intersect.ExtendThis || intersectType == Intersect.ExtendBoth;
            bool extOther = intersectType == Intersect.ExtendArgument || intersectType == Intersect.ExtendBoth;
            var a = IntersectSegs(); var b = entityPointer.IntersectSegs();
            foreach (var sa in a)
                foreach (var sb in b)
                    foreach (var p in CurveMath.Intersect(sa, extThis && Extendable, sb, extOther && entityPointer.Extendable))
                        if (!points.Any(q => q.DistanceTo(p) < 1e-9)) points.Add(p);
        }

        /// <summary>
        /// Every entity reports itself as planar here, with a plane normal to world Z at PlaneZ,
        /// whatever its own normal is. AutoCAD works out planarity and the plane from the entity's
        /// actual geometry and normal.
        /// </summary>
        public bool IsPlanar => true;
        public Plane GetPlane() => new Plane(new Point3d(0, 0, PlaneZ), Vector3d.ZAxis);
        internal virtual double PlaneZ => 0;
    }

    /// <summary>A curve: its geometry is a chain of line and arc segments (see Seg); parameters are per type.</summary>
    public abstract class Curve : Entity
    {
        internal abstract IList<Seg> Segs();
        internal override IList<Seg> IntersectSegs() => Segs();
        internal override IEnumerable<Point3d> ExtentPoints() => CurveMath.Hull(Segs());
        internal override IEnumerable<Entity> ExplodeParts() => null;
        internal override double PlaneZ => StartPoint.Z;

        public virtual Point3d StartPoint { get => Segs()[0].A; set => throw new Exception(ErrorStatus.NotApplicable); }
        public virtual Point3d EndPoint { get => Segs().Last().B; set => throw new Exception(ErrorStatus.NotApplicable); }
        public virtual bool Closed { get => false; set => throw new Exception(ErrorStatus.NotApplicable); }
        public double Area => Math.Abs(CurveMath.SignedArea(Segs()) + (Closed ? 0 : ClosingArea()));
        double ClosingArea() { var s = Segs(); return (s.Last().B.X * s[0].A.Y - s[0].A.X * s.Last().B.Y) / 2; }

        /// <summary>Segment and position of a parameter: by default one unit of parameter per segment.</summary>
        internal virtual (int, double) SegOf(double param)
        {
            int n = Segs().Count, i = Math.Max(0, Math.Min(n - 1, (int)Math.Floor(param)));
            return (i, param - i);
        }
        public virtual double StartParam => 0;
        public virtual double EndParam => Segs().Count;

        public Point3d GetPointAtDist(double value)
        {
            var s = Segs();
            if (value < -CurveMath.Eps || value > CurveMath.Length(s) + CurveMath.Eps) throw new Exception(ErrorStatus.InvalidInput);
            var (i, t) = CurveMath.AtDist(s, value);
            return s[i].At(t);
        }
        public double GetDistAtPoint(Point3d point)
        {
            var s = Segs();
            var (i, t, d) = CurveMath.Nearest(s, point, false);
            if (d > 1e-6) throw new Exception(ErrorStatus.InvalidInput, "point is not on the curve");
            return CurveMath.DistTo(s, i, t);
        }
        public Point3d GetClosestPointTo(Point3d givenPoint, bool extend)
        {
            var s = Segs();
            var (i, t, _) = CurveMath.Nearest(s, givenPoint, extend && Extendable || extend && s.Count > 1);
            return s[i].At(t);
        }
        public Vector3d GetFirstDerivative(Point3d point)
        {
            var s = Segs();
            var (i, t, _) = CurveMath.Nearest(s, point, Extendable);
            return Derivative(i, t);
        }
        internal virtual Vector3d Derivative(int i, double t) => Segs()[i].Tangent(t);

        /// <summary>Curves at the given distance, to the right of the curve's direction for a positive distance.</summary>
        public virtual DBObjectCollection GetOffsetCurves(double offsetDist)
        {
            var r = new DBObjectCollection();
            var segs = CurveMath.Offset(Segs(), offsetDist, Closed);
            if (segs.Count > 0) r.Add(FromSegs(segs, Closed));
            return r;
        }
        /// <summary>The curve cut at the points (sorted along the curve).</summary>
        public DBObjectCollection GetSplitCurves(Point3dCollection points)
        {
            var s = Segs();
            var cuts = points.Select(p => { var (i, t, _) = CurveMath.Nearest(s, p, false); return (i, t); }).ToList();
            return Split(cuts);
        }
        public DBObjectCollection GetSplitCurves(DoubleCollection parameters) => Split(parameters.Select(SegOf).ToList());
        DBObjectCollection Split(List<(int, double)> cuts)
        {
            var s = Segs();
            var at = cuts.Select(c => c.Item1 + c.Item2).Where(x => x > 1e-9 && x < s.Count - 1e-9).Distinct().OrderBy(x => x).ToList();
            var r = new DBObjectCollection();
            double from = 0;
            foreach (var to in at.Concat(new[] { (double)s.Count }))
            {
                if (to - from < 1e-9) continue;
                var piece = new List<Seg>();
                for (int i = (int)Math.Floor(from); i < s.Count && i < to; i++)
                {
                    double t0 = Math.Max(0, from - i), t1 = Math.Min(1, to - i);
                    if (t1 - t0 > 1e-12) piece.Add(s[i].Part(t0, t1));
                }
                r.Add(FromSegs(piece, false));
                from = to;
            }
            return r;
        }
        /// <summary>A new curve of this kind (or a polyline) made of the segments, with this curve's properties.</summary>
        internal virtual Curve FromSegs(List<Seg> segs, bool closed)
        {
            var pl = new Polyline();
            Polyline.Fill(pl, segs, closed);
            pl.CopyProps(this);
            return pl;
        }
    }

    public class Line : Curve
    {
        Point3d start, end;
        public Line() { }
        public Line(Point3d pointer1, Point3d pointer2) { start = pointer1; end = pointer2; }
        public override Point3d StartPoint { get => start; set { W(); start = value; } }
        public override Point3d EndPoint { get => end; set { W(); end = value; } }
        public double Length => start.DistanceTo(end);
        public double Angle => CurveMath.Norm(Math.Atan2(end.Y - start.Y, end.X - start.X));
        public Vector3d Delta => end - start;
        internal override IList<Seg> Segs() => new[] { new Seg(start, end, 0) };
        internal override bool Extendable => true;
        internal override (int, double) SegOf(double param) => (0, Length == 0 ? 0 : param / Length);
        public override double EndParam => Length;
        internal override Vector3d Derivative(int i, double t) => (end - start).GetNormal();
        internal override void Transform(Matrix3d m) { start = m.Apply(start); end = m.Apply(end); }
        internal override Curve FromSegs(List<Seg> segs, bool closed)
        {
            if (segs.Count != 1 || segs[0].IsArc) return base.FromSegs(segs, closed);
            var l = new Line(segs[0].A, segs[0].B); l.CopyProps(this); return l;
        }
        internal override string DxfName => "LINE";
    }

    public class Circle : Curve
    {
        Point3d center; double radius; Vector3d normal = Vector3d.ZAxis;
        public Circle() { }
        public Circle(Point3d center, Vector3d normal, double radius) { this.center = center; this.normal = normal; this.radius = radius; }
        public Point3d Center { get => center; set { W(); center = value; } }
        public double Radius { get => radius; set { W(); radius = value; } }
        public Vector3d Normal { get => normal; set { W(); normal = value; } }
        public double Diameter { get => 2 * radius; set { W(); radius = value / 2; } }
        public override bool Closed => true;
        internal override IList<Seg> Segs()
        {
            Point3d a = center + new Vector3d(radius, 0, 0), b = center - new Vector3d(radius, 0, 0);
            return new[] { new Seg(a, b, 1), new Seg(b, a, 1) };
        }
        internal override (int, double) SegOf(double param) { double u = CurveMath.Norm(param) / Math.PI; int i = Math.Min(1, (int)u); return (i, u - i); }
        public override double EndParam => 2 * Math.PI;
        internal override Vector3d Derivative(int i, double t) => Segs()[i].Tangent(t) / Math.PI;
        /// <summary>
        /// Only the centre and radius change here; the normal is left as it was, even under
        /// rotations that tilt the plane. AutoCAD's Circle.TransformBy also transforms the normal.
        /// </summary>
        internal override void Transform(Matrix3d m) { center = m.Apply(center); radius *= m.ScaleFactor; }
        internal override Curve FromSegs(List<Seg> segs, bool closed)
        {
            if (closed && segs.Count == 2) { var c = new Circle(segs[0].Center, normal, segs[0].Radius); c.CopyProps(this); return c; }
            return Arc.Join(segs) ?? base.FromSegs(segs, closed);
        }
        internal override string DxfName => "CIRCLE";
    }

    /// <summary>An arc counterclockwise about its normal from StartAngle to EndAngle. Angles are measured in the
    /// normal's plane from its X axis: the world X axis for +Z, the reversed one for -Z (other normals are taken as +Z).</summary>
    public class Arc : Curve
    {
        Point3d center; double radius, startAngle, endAngle; Vector3d normal = Vector3d.ZAxis;
        public Arc() { }
        public Arc(Point3d center, double radius, double startAngle, double endAngle) { this.center = center; this.radius = radius; this.startAngle = startAngle; this.endAngle = endAngle; }
        public Arc(Point3d center, Vector3d normal, double radius, double startAngle, double endAngle) : this(center, radius, startAngle, endAngle) { this.normal = normal; }
        public Point3d Center { get => center; set { W(); center = value; } }
        public double Radius { get => radius; set { W(); radius = value; } }
        public Vector3d Normal { get => normal; set { W(); normal = value; } }
        public double StartAngle { get => CurveMath.Norm(startAngle); set { W(); startAngle = value; } }
        public double EndAngle { get => CurveMath.Norm(endAngle); set { W(); endAngle = value; } }
        /// <summary>Sweep from StartAngle to EndAngle, in (0, 2pi].</summary>
        internal double TotalAngle { get { double s = CurveMath.Norm(endAngle - startAngle); return s < 1e-12 ? 2 * Math.PI : s; } }
        public double Length => radius * TotalAngle;
        bool Down => normal.Z < 0;
        Point3d At(double a) => new Point3d(center.X + radius * Math.Cos(a) * (Down ? -1 : 1), center.Y + radius * Math.Sin(a), center.Z);
        double AngleOf(Point3d p) => Math.Atan2(p.Y - center.Y, (p.X - center.X) * (Down ? -1 : 1));
        internal override IList<Seg> Segs()
        {
            double sw = TotalAngle, k = Down ? -1 : 1;
            if (sw <= Math.PI + 1e-12) return new[] { new Seg(At(startAngle), At(startAngle + sw), k * CurveMath.BulgeOf(sw)) };
            return new[] { new Seg(At(startAngle), At(startAngle + sw / 2), k * CurveMath.BulgeOf(sw / 2)), new Seg(At(startAngle + sw / 2), At(startAngle + sw), k * CurveMath.BulgeOf(sw / 2)) };
        }
        internal override bool Extendable => true;
        internal override (int, double) SegOf(double param)
        {
            int n = Segs().Count; double u = CurveMath.Norm(param - StartAngle) / TotalAngle * n;
            if (u < 1e-9 && Math.Abs(param - EndParam) < 1e-9) u = n;
            int i = Math.Max(0, Math.Min(n - 1, (int)u));
            return (i, u - i);
        }
        public override double StartParam => StartAngle;
        public override double EndParam => StartAngle + TotalAngle;
        /// <summary>
        /// The normal changes here only by flipping its sign when the matrix mirrors. AutoCAD
        /// transforms the arc's normal with the matrix, so tilting rotations move it out of the XY
        /// plane.
        /// </summary>
        internal override void Transform(Matrix3d m)
        {
            Point3d s = m.Apply(StartPoint), e = m.Apply(EndPoint);
            center = m.Apply(center); radius *= m.ScaleFactor;
            if (m.Mirrors) normal = -normal;
            startAngle = AngleOf(s); endAngle = AngleOf(e);
        }
        internal override Curve FromSegs(List<Seg> segs, bool closed)
        {
            var a = Join(segs); if (a == null) return base.FromSegs(segs, closed);
            a.CopyProps(this); return a;
        }
        /// <summary>An arc from arc segments of one circle turning the same way, or null.</summary>
        internal static Arc Join(List<Seg> segs)
        {
            if (segs.Count == 0 || segs.Any(s => !s.IsArc || Math.Sign(s.Bulge) != Math.Sign(segs[0].Bulge))) return null;
            var a = new Arc(segs[0].Center, segs[0].Bulge > 0 ? Vector3d.ZAxis : -Vector3d.ZAxis, segs[0].Radius, 0, 0);
            a.startAngle = a.AngleOf(segs[0].A); a.endAngle = a.AngleOf(segs.Last().B);
            return a;
        }
        internal override string DxfName => "ARC";
    }

    /// <summary>Lightweight polyline: 2D vertices with bulges and widths at an elevation.</summary>
    public class Polyline : Curve
    {
        internal struct Vertex { public Point2d P; public double Bulge, StartWidth, EndWidth; }
        internal List<Vertex> verts = new List<Vertex>();
        bool closed; double elevation; Vector3d normal = Vector3d.ZAxis;

        public Polyline() { }
        public Polyline(int vertices) { }
        public int NumberOfVertices => verts.Count;
        public override bool Closed { get => closed; set { W(); closed = value; } }
        public double Elevation { get => elevation; set { W(); elevation = value; } }
        /// <summary>
        /// Vertices are always read as world X and Y at the elevation, whatever Normal holds.
        /// AutoCAD reads polyline vertices in the coordinate system of the normal.
        /// </summary>
        public Vector3d Normal { get => normal; set { W(); normal = value; } }
        public double Length => CurveMath.Length(Segs());

        Vertex V(int i) => i >= 0 && i < verts.Count ? verts[i] : throw new Exception(ErrorStatus.InvalidIndex);
        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth)
        {
            W();
            if (index < 0 || index > verts.Count) throw new Exception(ErrorStatus.InvalidIndex);
            verts.Insert(index, new Vertex { P = pt, Bulge = bulge, StartWidth = startWidth, EndWidth = endWidth });
        }
        public void RemoveVertexAt(int index) { W(); V(index); verts.RemoveAt(index); }
        public Point2d GetPoint2dAt(int index) => V(index).P;
        public Point3d GetPoint3dAt(int index) { var p = V(index).P; return new Point3d(p.X, p.Y, elevation); }
        public void SetPointAt(int index, Point2d pt) { W(); var v = V(index); v.P = pt; verts[index] = v; }
        public double GetBulgeAt(int index) => V(index).Bulge;
        public void SetBulgeAt(int index, double bulge) { W(); var v = V(index); v.Bulge = bulge; verts[index] = v; }
        public void SetStartWidthAt(int index, double w) { W(); var v = V(index); v.StartWidth = w; verts[index] = v; }
        public void SetEndWidthAt(int index, double w) { W(); var v = V(index); v.EndWidth = w; verts[index] = v; }

        /// <summary>Segment i runs from vertex i to the next (to vertex 0 for the closing one).</summary>
        Seg SegAt(int i)
        {
            int n = verts.Count;
            if (i < 0 || i >= (closed ? n : n - 1)) throw new Exception(ErrorStatus.InvalidIndex);
            return new Seg(GetPoint3dAt(i), GetPoint3dAt((i + 1) % n), verts[i].Bulge);
        }
        internal override IList<Seg> Segs()
        {
            int n = verts.Count;
            if (n == 0) throw new Exception(ErrorStatus.InvalidInput, "polyline has no vertices");
            if (n == 1) return new[] { new Seg(GetPoint3dAt(0), GetPoint3dAt(0), 0) };
            var r = new List<Seg>();
            for (int i = 0; i < (closed ? n : n - 1); i++) r.Add(SegAt(i));
            return r;
        }
        public override double EndParam => closed ? verts.Count : verts.Count - 1;
        public LineSegment2d GetLineSegment2dAt(int index)
        {
            var s = SegAt(index);
            if (s.IsArc) throw new Exception(ErrorStatus.NotApplicable, "segment is an arc");
            return new LineSegment2d(new Point2d(s.A.X, s.A.Y), new Point2d(s.B.X, s.B.Y));
        }
        public CircularArc2d GetArcSegment2dAt(int index)
        {
            var s = SegAt(index);
            if (!s.IsArc) throw new Exception(ErrorStatus.NotApplicable, "segment is not an arc");
            var c = s.Center; double a0 = s.StartAngle; bool cw = s.Sweep < 0;
            if (cw) a0 = -a0;
            return new CircularArc2d(new Point2d(c.X, c.Y), s.Radius, a0, a0 + Math.Abs(s.Sweep), cw);
        }
        public CircularArc3d GetArcSegmentAt(int index)
        {
            var s = SegAt(index);
            if (!s.IsArc) throw new Exception(ErrorStatus.NotApplicable, "segment is not an arc");
            var n = s.Sweep > 0 ? Vector3d.ZAxis : -Vector3d.ZAxis;
            var refv = Vector3d.XAxis;
            double a0 = s.StartAngle; if (s.Sweep < 0) a0 = -a0;
            return new CircularArc3d(s.Center, n, refv, s.Radius, CurveMath.Norm(a0), CurveMath.Norm(a0) + Math.Abs(s.Sweep));
        }

        internal static void Fill(Polyline pl, IList<Seg> segs, bool closed)
        {
            pl.verts.Clear();
            pl.elevation = segs.Count > 0 ? segs[0].A.Z : 0;
            foreach (var s in segs) pl.verts.Add(new Vertex { P = new Point2d(s.A.X, s.A.Y), Bulge = s.Bulge });
            if (!closed && segs.Count > 0) pl.verts.Add(new Vertex { P = new Point2d(segs.Last().B.X, segs.Last().B.Y) });
            pl.closed = closed;
        }
        internal override void Transform(Matrix3d m)
        {
            bool mirror = m.Mirrors; double k = m.ScaleFactor;
            for (int i = 0; i < verts.Count; i++)
            {
                var v = verts[i];
                var p = m.Apply(new Point3d(v.P.X, v.P.Y, elevation));
                v.P = new Point2d(p.X, p.Y); v.StartWidth *= k; v.EndWidth *= k;
                if (mirror) v.Bulge = -v.Bulge;
                verts[i] = v;
            }
            if (verts.Count > 0) elevation = m.Apply(new Point3d(0, 0, elevation)).Z;
        }
        internal override IEnumerable<Entity> ExplodeParts() => Segs().Select(s =>
        {
            Curve c;
            if (s.IsArc)
            {
                var cc = s.Center; double a0 = s.StartAngle, a1 = a0 + s.Sweep;
                c = s.Sweep > 0 ? new Arc(cc, s.Radius, a0, a1) : new Arc(cc, s.Radius, a1, a0);
            }
            else c = new Line(s.A, s.B);
            c.CopyProps(this);
            return (Entity)c;
        }).ToList();
        internal override string DxfName => "LWPOLYLINE";
    }
}
