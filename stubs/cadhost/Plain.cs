// Stand-in for the host API (not the real host): objects kept as plain containers of their settings
// (solids keep their parameters and extents, tables their cell texts).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum BooleanOperationType { BoolUnite = 0, BoolIntersect = 1, BoolSubtract = 2 }

    /// <summary>An entity whose shape is an axis-aligned box: its extents, moved with its transforms.</summary>
    public abstract class BoxEntity : Entity
    {
        internal bool empty = true;
        internal Point3d min, max;
        internal void SetBox(IEnumerable<Point3d> pts)
        {
            var l = pts.ToList();
            empty = l.Count == 0;
            if (empty) return;
            var e = Extents3d.Of(l);
            min = e.MinPoint; max = e.MaxPoint;
        }
        internal IEnumerable<Point3d> Corners() => empty ? new Point3d[0] :
            new[] { min.X, max.X }.SelectMany(x => new[] { min.Y, max.Y }.SelectMany(y => new[] { min.Z, max.Z }.Select(z => new Point3d(x, y, z)))).ToList();
        internal override IEnumerable<Point3d> ExtentPoints() => Corners();
        internal override void Transform(Matrix3d m) => SetBox(Corners().Select(m.Apply));
        internal static IEnumerable<Point3d> Box(Entity e)
        {
            try { var x = e.GeometricExtents; return new[] { x.MinPoint, x.MaxPoint }; }
            catch (Exception) { return new Point3d[0]; }
        }
    }

    public enum SweepOptionsAlignOption { AlignSweepEntityToPath = 1 }

    public class SweepOptions { }
    public class RevolveOptions { }
    public class LoftOptions { }
    public class SweepOptionsBuilder
    {
        public SweepOptionsAlignOption Align { get; set; }
        /// <summary>
        /// The builder's Align setting is dropped here, since this stub returns an empty
        /// SweepOptions, unlike AutoCAD, whose builder carries its settings into the options it
        /// makes.
        /// </summary>
        public SweepOptions ToSweepOptions() => new SweepOptions();
    }
    public class RevolveOptionsBuilder
    {
        public bool CloseToAxis { get; set; }
        public double DraftAngle { get; set; }
        public double TwistAngle { get; set; }
        /// <summary>
        /// CloseToAxis, DraftAngle and TwistAngle are dropped here, since this stub returns an
        /// empty RevolveOptions, unlike AutoCAD, whose builder carries its settings into the
        /// options.
        /// </summary>
        public RevolveOptions ToRevolveOptions() => new RevolveOptions();
    }
    public class LoftOptionsBuilder
    {
        public bool Ruled { get; set; }
        /// <summary>
        /// Ruled is dropped here, since this stub returns an empty LoftOptions, unlike AutoCAD,
        /// whose builder carries its settings into the options.
        /// </summary>
        public LoftOptions ToLoftOptions() => new LoftOptions();
    }

    /// <summary>A solid: what made it, and its extents. Primitives are centred on the origin as the host makes them.</summary>
    public class Solid3d : BoxEntity
    {
        internal string made = "";
        void Make(string what, IEnumerable<Point3d> pts) { W(); made = what; SetBox(pts); }
        static IEnumerable<Point3d> Centred(double x, double y, double z) => new[] { new Point3d(-x / 2, -y / 2, -z / 2), new Point3d(x / 2, y / 2, z / 2) };
        public void CreateBox(double xLen, double yLen, double zLen) => Make("box", Centred(xLen, yLen, zLen));
        public void CreateWedge(double xLen, double yLen, double zLen) => Make("wedge", Centred(xLen, yLen, zLen));
        public void CreateFrustum(double height, double xRadius, double yRadius, double topXRadius)
        {
            double r = Math.Max(Math.Max(xRadius, topXRadius), yRadius);
            Make("frustum", Centred(2 * r, 2 * r, height));
        }
        public void CreateTorus(double majorRadius, double minorRadius) =>
            Make("torus", Centred(2 * (majorRadius + minorRadius), 2 * (majorRadius + minorRadius), 2 * minorRadius));
        /// <summary>Extents of the path grown by the profile's size.</summary>
        public void CreateSweptSolid(Entity sweepEntity, Entity pathEntity, SweepOptions sweepOptions)
        {
            // No swept shape is built and the options are ignored. The result is only the path's
            // extents grown on every side by half the diagonal of the profile's extents, unlike
            // AutoCAD, which sweeps the profile along the path.
            var p = Box(sweepEntity).ToList();
            double r = p.Count == 2 ? p[0].DistanceTo(p[1]) / 2 : 0;
            var d = new Vector3d(r, r, r);
            Make("sweep", Box(pathEntity).SelectMany(x => new[] { x - d, x + d }));
        }
        /// <summary>Extents of the profile turned about the axis in steps over the angle.</summary>
        public void CreateRevolvedSolid(Entity revEnt, Point3d axisPoint, Vector3d axisDir, double revAngle, double startAngle, RevolveOptions revolveOptions)
        {
            // No revolved shape is built and the options are ignored. Only the two corners of the
            // profile's extents, turned to 25 evenly spaced angles, set the extents, unlike
            // AutoCAD, which builds the revolved solid.
            var p = Box(revEnt).ToList();
            var pts = new List<Point3d>();
            for (int i = 0; i <= 24; i++)
            {
                var m = Matrix3d.Rotation(startAngle + revAngle * i / 24, axisDir, axisPoint);
                pts.AddRange(p.Select(m.Apply));
            }
            Make("revolve", pts);
        }
        /// <summary>
        /// The guide curves, path curve and options are ignored, and the extents are just those of
        /// the cross sections, unlike AutoCAD, which lofts a solid through them.
        /// </summary>
        public void CreateLoftedSolid(Entity[] crossSectionCurves, Entity[] guideCurves, Entity pathCurve, LoftOptions loftOptions) =>
            Make("loft", crossSectionCurves.SelectMany(Box));
        /// <summary>Unite takes the union of the extents, intersect their overlap; the other solid is used up.</summary>
        public void BooleanOperation(BooleanOperationType operation, Solid3d solid)
        {
            W();
            // Only boxes are combined here, unlike AutoCAD's true boolean of the solids. A
            // subtract leaves this solid's extents as they were.
            if (operation == BooleanOperationType.BoolUnite) SetBox(Corners().Concat(solid.Corners()));
            else if (operation == BooleanOperationType.BoolIntersect)
            {
                if (solid.empty) empty = true;
                else if (!empty)
                {
                    min = new Point3d(Math.Max(min.X, solid.min.X), Math.Max(min.Y, solid.min.Y), Math.Max(min.Z, solid.min.Z));
                    max = new Point3d(Math.Min(max.X, solid.max.X), Math.Min(max.Y, solid.max.Y), Math.Min(max.Z, solid.max.Z));
                    empty = min.X > max.X || min.Y > max.Y || min.Z > max.Z;
                }
            }
            made += " " + operation;
            solid.empty = true;
        }
        /// <summary>
        /// This stub keeps the whole solid and its extents and only notes the slice, unlike
        /// AutoCAD, which cuts the solid by the plane and keeps one side.
        /// </summary>
        public void Slice(Plane plane) { W(); made += " sliced"; }
        internal override string DxfName => "3DSOLID";
        internal override string ClassName => "AcDb3dSolid";
    }

    /// <summary>A plane region bounded by closed loops of line and arc segments.</summary>
    public class Region : Entity
    {
        internal List<Seg> segs = new List<Seg>();
        internal List<int> loopStarts = new List<int>();
        internal List<bool> holes = new List<bool>();
        internal IEnumerable<List<Seg>> Loops() =>
            loopStarts.Select((s, i) => segs.GetRange(s, (i + 1 < loopStarts.Count ? loopStarts[i + 1] : segs.Count) - s));
        void AddLoop(IList<Seg> loop, bool hole) { loopStarts.Add(segs.Count); holes.Add(hole); segs.AddRange(loop); }
        /// <summary>Outer loops add their area, holes take theirs away.</summary>
        public double Area => Loops().Select((l, i) => Math.Abs(CurveMath.SignedArea(l)) * (holes[i] ? -1 : 1)).Sum();

        /// <summary>One region per closed curve, and per chain of open curves whose ends meet.</summary>
        public static DBObjectCollection CreateFromCurves(DBObjectCollection curveSegments)
        {
            var r = new DBObjectCollection();
            var open = new List<List<Seg>>();
            foreach (Curve c in curveSegments)
            {
                if (c.Closed) { var reg = new Region(); reg.AddLoop(c.Segs(), false); r.Add(reg); }
                else open.Add(c.Segs().ToList());
            }
            while (open.Count > 0)
            {
                var chain = open[0]; open.RemoveAt(0);
                for (bool grown = true; grown && chain[0].A.DistanceTo(chain.Last().B) > 1e-6;)
                {
                    grown = false;
                    for (int i = 0; i < open.Count; i++)
                    {
                        var o = open[i];
                        if (o[0].A.DistanceTo(chain.Last().B) < 1e-6) chain.AddRange(o);
                        else if (o.Last().B.DistanceTo(chain.Last().B) < 1e-6) chain.AddRange(o.AsEnumerable().Reverse().Select(s => s.Reverse()));
                        else continue;
                        open.RemoveAt(i); grown = true; break;
                    }
                }
                if (chain[0].A.DistanceTo(chain.Last().B) > 1e-6) throw new Exception(ErrorStatus.InvalidInput, "curves do not close");
                var reg = new Region(); reg.AddLoop(chain, false); r.Add(reg);
            }
            return r;
        }
        /// <summary>Unite adds the other's loops, subtract adds them as holes; intersect clips one straight-edged loop
        /// by the other when either is convex, and else keeps the smaller region.</summary>
        public void BooleanOperation(BooleanOperationType operation, Region otherRegion)
        {
            W();
            var other = otherRegion.Loops().Select((l, i) => (l, otherRegion.holes[i])).ToList();
            var clipped = operation == BooleanOperationType.BoolIntersect ? ClipConvex(otherRegion) : null;
            if (clipped != null) { segs.Clear(); loopStarts.Clear(); holes.Clear(); if (clipped.Count > 2) AddLoop(clipped, false); }
            else if (operation == BooleanOperationType.BoolIntersect)
            {
                // Without a usable clip, this stub keeps the smaller region whole rather than the
                // true overlap that AutoCAD computes.
                if (otherRegion.Area < Area) { segs.Clear(); loopStarts.Clear(); holes.Clear(); foreach (var (l, h) in other) AddLoop(l, h); }
            }
            else foreach (var (l, h) in other) AddLoop(l, operation == BooleanOperationType.BoolSubtract ? !h : h);
            otherRegion.segs.Clear(); otherRegion.loopStarts.Clear(); otherRegion.holes.Clear();
        }
        /// <summary>The edges of the overlap of two one-loop regions of straight edges, one of them convex: the other
        /// loop cut by each edge of the convex one in turn, each corner kept once. Null for regions of another kind.</summary>
        List<Seg> ClipConvex(Region other)
        {
            if (loopStarts.Count != 1 || other.loopStarts.Count != 1 || holes[0] || other.holes[0] || segs.Concat(other.segs).Any(s => s.IsArc)) return null;
            var polySegs = segs;
            var clipSegs = other.segs;
            if (!Convex(clipSegs.Select(s => s.A).ToList())) { if (!Convex(polySegs.Select(s => s.A).ToList())) return null; (polySegs, clipSegs) = (clipSegs, polySegs); }
            var poly = polySegs.Select(s => s.A).ToList();
            var clip = clipSegs.Select(s => s.A).ToList();
            double turn = Math.Sign(CurveMath.SignedArea(clipSegs));
            for (int e = 0; e < clip.Count && poly.Count > 0; e++)
            {
                Point3d c1 = clip[e], c2 = clip[(e + 1) % clip.Count];
                Func<Point3d, double> side = p => turn * ((c2.X - c1.X) * (p.Y - c1.Y) - (c2.Y - c1.Y) * (p.X - c1.X));
                var cut = new List<Point3d>();
                for (int i = 0; i < poly.Count; i++)
                {
                    Point3d prev = poly[(i + poly.Count - 1) % poly.Count], cur = poly[i];
                    double sp = side(prev), sc = side(cur);
                    if (sp * sc < 0) { double k = sp / (sp - sc); cut.Add(new Point3d(prev.X + (cur.X - prev.X) * k, prev.Y + (cur.Y - prev.Y) * k, prev.Z)); }
                    if (sc >= 0) cut.Add(cur);
                }
                poly = cut;
            }
            poly = poly.Where((p, i) => p.DistanceTo(poly[(i + 1) % poly.Count]) > 1e-6).ToList();
            var result = poly.Select((p, i) => new Seg(p, poly[(i + 1) % poly.Count], 0)).ToList();
            // regions that only touch share no area
            return Math.Abs(CurveMath.SignedArea(result)) * 2 < 1e-9 ? new List<Seg>() : result;
        }
        static bool Convex(List<Point3d> p)
        {
            int sign = 0;
            for (int i = 0; i < p.Count; i++)
            {
                Point3d a = p[i], b = p[(i + 1) % p.Count], c = p[(i + 2) % p.Count];
                double cross = (b.X - a.X) * (c.Y - b.Y) - (b.Y - a.Y) * (c.X - b.X);
                int s = Math.Abs(cross) < 1e-9 ? 0 : Math.Sign(cross);
                if (s != 0 && sign != 0 && s != sign) return false;
                if (s != 0) sign = s;
            }
            return true;
        }
        internal override IEnumerable<Point3d> ExtentPoints() => CurveMath.Hull(segs);
        internal override IList<Seg> IntersectSegs() => segs;
        internal override void Transform(Matrix3d m)
        {
            bool mirror = m.Mirrors;
            for (int i = 0; i < segs.Count; i++) segs[i] = new Seg(m.Apply(segs[i].A), m.Apply(segs[i].B), mirror ? -segs[i].Bulge : segs[i].Bulge);
        }
        internal override string DxfName => "REGION";
    }

    public enum HatchLoopTypes { Default = 0, External = 1, Polyline = 2, Outermost = 16 }
    public enum HatchPatternType { PreDefined = 1, CustomDefined = 2 }

    /// <summary>A hatch: its pattern settings and the outline points of its loops.</summary>
    public class Hatch : BoxEntity
    {
        HatchPatternType patternType;
        string patternName = "";
        double patternScale = 1, patternAngle, elevation;
        bool associative;
        public HatchPatternType PatternType => patternType;
        public string PatternName => patternName;
        public double PatternScale { get => patternScale; set { W(); patternScale = value; } }
        public double PatternAngle { get => patternAngle; set { W(); patternAngle = value; } }
        public double Elevation { get => elevation; set { W(); elevation = value; } }
        public bool Associative { get => associative; set { W(); associative = value; } }
        public void SetHatchPattern(HatchPatternType patType, string patName) { W(); patternType = patType; patternName = patName; }
        public void AppendLoop(HatchLoopTypes loopType, ObjectIdCollection dbObjIds)
        {
            W();
            // The loop type is ignored and no boundary loop is stored. The objects' extents only
            // widen the hatch's box, unlike AutoCAD, which keeps each appended loop.
            SetBox(Corners().Concat(dbObjIds.Cast<ObjectId>().SelectMany(i => Box((Entity)i.Obj))));
        }
        /// <summary>
        /// Does nothing in this stub, unlike AutoCAD, which computes the hatch's pattern lines.
        /// </summary>
        public void EvaluateHatch(bool underEstimateNumLines) { }
        internal override string DxfName => "HATCH";
    }

    public enum ContentType { MTextContent = 2 }

    /// <summary>A multileader: an MText and leader lines of vertices (the first vertex is the arrow point).</summary>
    public class MLeader : Entity
    {
        internal struct Vertex { public int Line; public Point3d P; }
        internal List<Vertex> vertices = new List<Vertex>();
        MText mText;
        ContentType contentType = ContentType.MTextContent;
        ObjectId mLeaderStyle;
        double landingGap, arrowSize = 4, doglegLength = 8, scale = 1;
        bool enableDogleg = true;
        public MText MText { get => mText == null ? null : (MText)mText.Clone(); set { W(); mText = value == null ? null : (MText)value.Clone(); } }
        public ContentType ContentType { get => contentType; set { W(); contentType = value; } }
        public ObjectId MLeaderStyle { get => mLeaderStyle; set { W(); mLeaderStyle = value; } }
        public double LandingGap { get => landingGap; set { W(); landingGap = value; } }
        public double ArrowSize { get => arrowSize; set { W(); arrowSize = value; } }
        public double DoglegLength { get => doglegLength; set { W(); doglegLength = value; } }
        public bool EnableDogleg { get => enableDogleg; set { W(); enableDogleg = value; } }
        public double Scale { get => scale; set { W(); scale = value; } }
        /// <summary>A new leader line from the point to the text; returns its index.</summary>
        public int AddLeaderLine(Point3d point)
        {
            W();
            int line = vertices.Count == 0 ? 0 : vertices.Max(v => v.Line) + 1;
            vertices.Add(new Vertex { Line = line, P = point });
            if (mText != null) vertices.Add(new Vertex { Line = line, P = mText.Location });
            return line;
        }
        public Point3d GetVertex(int leaderLineIndex, int index)
        {
            var l = vertices.Where(v => v.Line == leaderLineIndex).ToList();
            return index >= 0 && index < l.Count ? l[index].P : throw new Exception(ErrorStatus.InvalidIndex);
        }
        internal override IEnumerable<Point3d> ExtentPoints() => vertices.Select(v => v.P).Concat(mText == null ? new Point3d[0] : mText.ExtentPoints());
        internal override void Transform(Matrix3d m)
        {
            for (int i = 0; i < vertices.Count; i++) { var v = vertices[i]; v.P = m.Apply(v.P); vertices[i] = v; }
            mText?.Transform(m);
        }
        internal override string DxfName => "MULTILEADER";
        internal override string ClassName => "AcDbMLeader";
    }

    public class MLeaderStyle : DBObject
    {
        string name = "";
        ObjectId arrowSymbolId;
        public string Name { get => name; set { W(); name = value; } }
        public ObjectId ArrowSymbolId { get => arrowSymbolId; set { W(); arrowSymbolId = value; } }
        /// <summary>Adds the style to the database's multileader style dictionary under the name.</summary>
        public ObjectId PostMLeaderStyleToDb(Database db, string styleName)
        {
            name = styleName;
            return ((DBDictionary)db.MLeaderStyleDictionaryId.Obj).Put(styleName, this);
        }
        internal override string DxfName => "MLEADERSTYLE";
    }

    /// <summary>A multiline: its vertices.</summary>
    public class Mline : Entity
    {
        internal List<Point3d> points = new List<Point3d>();
        public Point3d VertexAt(int index) => index >= 0 && index < points.Count ? points[index] : throw new Exception(ErrorStatus.InvalidIndex);
        internal override IEnumerable<Point3d> ExtentPoints() => points;
        internal override void Transform(Matrix3d m) => points = points.Select(m.Apply).ToList();
        internal override string DxfName => "MLINE";
    }

    /// <summary>A 3D face of three or four corners.</summary>
    public class Face : Entity
    {
        internal List<Point3d> corners = new List<Point3d> { Point3d.Origin, Point3d.Origin, Point3d.Origin, Point3d.Origin };
        public Face() { }
        public Face(Point3d pointer1, Point3d pointer2, Point3d pointer3, Point3d pointer4, bool visibilityEdge1, bool visibilityEdge2, bool visibilityEdge3, bool visibilityEdge4)
        {
            // The four edge visibility flags are ignored here, unlike AutoCAD, which keeps a
            // visibility setting for each edge.
            corners = new List<Point3d> { pointer1, pointer2, pointer3, pointer4 };
        }
        public Point3d GetVertexAt(short index) => index >= 0 && index < 4 ? corners[index] : throw new Exception(ErrorStatus.InvalidIndex);
        public void SetVertexAt(short index, Point3d point) { W(); GetVertexAt(index); corners[index] = point; }
        internal override IEnumerable<Point3d> ExtentPoints() => corners;
        internal override void Transform(Matrix3d m) => corners = corners.Select(m.Apply).ToList();
        internal override string DxfName => "3DFACE";
    }

    /// <summary>Draw order of a block's entities: kept as a list of ids.</summary>
    public class DrawOrderTable : DBObject
    {
        internal List<ObjectId> order = new List<ObjectId>();
        public void MoveToBottom(ObjectIdCollection objectIds) { W(); order.RemoveAll(objectIds.Contains); order.InsertRange(0, objectIds); }
        public void MoveToTop(ObjectIdCollection objectIds) { W(); order.RemoveAll(objectIds.Contains); order.AddRange(objectIds); }
        internal override string DxfName => "SORTENTSTABLE";
    }

    public class LinetypeTableRecord : SymbolTableRecord
    {
        internal List<double> shapeScales = new List<double>();
        public void SetShapeScaleAt(int index, double scale)
        {
            W();
            while (shapeScales.Count <= index) shapeScales.Add(1);
            shapeScales[index] = scale;
        }
    }

    public class DimStyleTableRecord : SymbolTableRecord
    {
        double dimtxt = 2.5, dimasz = 2.5, dimgap = 0.625, dimlfac = 1;
        public double Dimtxt { get => dimtxt; set { W(); dimtxt = value; } }
        public double Dimasz { get => dimasz; set { W(); dimasz = value; } }
        public double Dimgap { get => dimgap; set { W(); dimgap = value; } }
        public double Dimlfac { get => dimlfac; set { W(); dimlfac = value; } }
    }

    public abstract class AbstractViewTable : SymbolTable { }

    /// <summary>A leader: its vertices; it explodes into lines.</summary>
    public class Leader : Entity
    {
        internal List<Point3d> points = new List<Point3d>();
        internal override IEnumerable<Point3d> ExtentPoints() => points;
        internal override IEnumerable<Entity> ExplodeParts() => points.Zip(points.Skip(1), (a, b) => { var l = new Line(a, b); l.CopyProps(this); return (Entity)l; }).ToList();
        internal override void Transform(Matrix3d m) => points = points.Select(m.Apply).ToList();
        internal override string DxfName => "LEADER";
    }

    /// <summary>An aligned dimension: its three points, text and style.</summary>
    public class AlignedDimension : Entity
    {
        Point3d xLine1Point, xLine2Point, dimLinePoint;
        string dimensionText;
        ObjectId dimensionStyle;
        AlignedDimension() { }
        public AlignedDimension(Point3d xLine1Point, Point3d xLine2Point, Point3d dimLinePoint, string dimText, ObjectId dimStyle)
        {
            this.xLine1Point = xLine1Point; this.xLine2Point = xLine2Point; this.dimLinePoint = dimLinePoint; dimensionText = dimText; dimensionStyle = dimStyle;
        }
        internal override IEnumerable<Point3d> ExtentPoints() => new[] { xLine1Point, xLine2Point, dimLinePoint };
        internal override void Transform(Matrix3d m) { xLine1Point = m.Apply(xLine1Point); xLine2Point = m.Apply(xLine2Point); dimLinePoint = m.Apply(dimLinePoint); }
        internal override string DxfName => "DIMENSION";
    }
}

namespace Autodesk.AutoCAD.DatabaseServices.Filters { internal static class NamespaceMarker { } }
namespace Autodesk.AutoCAD.Windows { internal static class NamespaceMarker { } }
namespace Autodesk.AutoCAD.Internal { internal static class NamespaceMarker { } }
namespace Autodesk.AutoCAD.GraphicsInterface { internal static class NamespaceMarker { } }
namespace Autodesk.AutoCAD.GraphicsSystem { internal static class NamespaceMarker { } }
namespace Autodesk.Aec { internal static class NamespaceMarker { } }
namespace Autodesk.Civil { internal static class NamespaceMarker { } }
namespace Autodesk.Civil.DatabaseServices.Network { internal static class NamespaceMarker { } }
