// Stand-in for the host API (not the real host): points, vectors, matrices and simple curves.
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Geometry
{
    public struct Point3d
    {
        public double X, Y, Z;
        public Point3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public Point3d(double[] xyz) { X = xyz[0]; Y = xyz[1]; Z = xyz.Length > 2 ? xyz[2] : 0; }
        public static Point3d Origin => new Point3d(0, 0, 0);
        [System.Runtime.CompilerServices.IndexerName("Coordinate")]
        public double this[int i] => i == 0 ? X : i == 1 ? Y : i == 2 ? Z : throw new IndexOutOfRangeException();
        public double DistanceTo(Point3d p) => (p - this).Length;
        public Vector3d GetAsVector() => new Vector3d(X, Y, Z);
        public double[] ToArray() => new[] { X, Y, Z };
        public Point3d TransformBy(Matrix3d m) => m.Apply(this);
        public bool IsEqualTo(Point3d p) => DistanceTo(p) < 1e-10;
        public Point3d Project(Plane pl, Vector3d dir)
        {
            double d = dir.DotProduct(pl.Normal);
            if (Math.Abs(d) < 1e-12) return this;
            double t = (pl.PointOnPlane - this).DotProduct(pl.Normal) / d;
            return this + dir * t;
        }
        public static Vector3d operator -(Point3d a, Point3d b) => new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Point3d operator -(Point3d a, Vector3d v) => new Point3d(a.X - v.X, a.Y - v.Y, a.Z - v.Z);
        public static Point3d operator +(Point3d a, Vector3d v) => new Point3d(a.X + v.X, a.Y + v.Y, a.Z + v.Z);
        /// <summary>
        /// Coordinates are compared exactly in this stub. AutoCAD's Point3d equality operator
        /// applies the global tolerance, as IsEqualTo does.
        /// </summary>
        public static bool operator ==(Point3d a, Point3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Point3d a, Point3d b) => !(a == b);
        public override bool Equals(object o) => o is Point3d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() * 7 ^ Z.GetHashCode() * 13;
        public override string ToString() => "(" + X + "," + Y + "," + Z + ")";
    }

    public struct Point2d
    {
        public double X, Y;
        public Point2d(double x, double y) { X = x; Y = y; }
        public static Point2d Origin => new Point2d(0, 0);
        public double GetDistanceTo(Point2d p) => Math.Sqrt((p.X - X) * (p.X - X) + (p.Y - Y) * (p.Y - Y));
        public bool IsEqualTo(Point2d p) => GetDistanceTo(p) < 1e-10;
        public static Vector2d operator -(Point2d a, Point2d b) => new Vector2d(a.X - b.X, a.Y - b.Y);
        public static Point2d operator +(Point2d a, Vector2d v) => new Point2d(a.X + v.X, a.Y + v.Y);
        /// <summary>
        /// Exact comparison here as well, unlike AutoCAD's Point2d equality operator, which applies
        /// the global tolerance.
        /// </summary>
        public static bool operator ==(Point2d a, Point2d b) => a.X == b.X && a.Y == b.Y;
        public static bool operator !=(Point2d a, Point2d b) => !(a == b);
        public override bool Equals(object o) => o is Point2d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() * 7;
        public override string ToString() => "(" + X + "," + Y + ")";
    }

    public struct Vector2d
    {
        public double X, Y;
        public Vector2d(double x, double y) { X = x; Y = y; }
        public double Length => Math.Sqrt(X * X + Y * Y);
        public double Angle { get { double a = Math.Atan2(Y, X); return a < 0 ? a + 2 * Math.PI : a; } }
    }

    public struct Vector3d
    {
        public double X, Y, Z;
        public Vector3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public static Vector3d XAxis => new Vector3d(1, 0, 0);
        public static Vector3d YAxis => new Vector3d(0, 1, 0);
        public static Vector3d ZAxis => new Vector3d(0, 0, 1);
        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);
        internal Vector3d GetNormal() { double l = Length; return l == 0 ? this : this / l; }
        public double DotProduct(Vector3d v) => X * v.X + Y * v.Y + Z * v.Z;
        public Vector3d CrossProduct(Vector3d v) => new Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X);
        public Vector3d GetPerpendicularVector()
        {
            var a = Math.Abs(X) < 1.0 / 64 && Math.Abs(Y) < 1.0 / 64 ? YAxis : ZAxis;
            return a.CrossProduct(this).GetNormal();
        }
        public Vector3d RotateBy(double angle, Vector3d axis) => Matrix3d.Rotation(angle, axis, Point3d.Origin).Apply(this);
        public Vector3d TransformBy(Matrix3d m) => m.Apply(this);
        /// <summary>Angle of the vector projected onto the plane, measured from the plane's U axis counterclockwise.</summary>
        public double AngleOnPlane(Plane pl)
        {
            double a = Math.Atan2(DotProduct(pl.V), DotProduct(pl.U));
            return a < 0 ? a + 2 * Math.PI : a;
        }
        public static Vector3d operator -(Vector3d a, Vector3d b) => new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Vector3d operator +(Vector3d a, Vector3d b) => new Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        public static Vector3d operator -(Vector3d a) => new Vector3d(-a.X, -a.Y, -a.Z);
        public static Vector3d operator *(Vector3d a, double k) => new Vector3d(a.X * k, a.Y * k, a.Z * k);
        public static Vector3d operator *(double k, Vector3d a) => a * k;
        public static Vector3d operator /(Vector3d a, double k) => new Vector3d(a.X / k, a.Y / k, a.Z / k);
        public override string ToString() => "(" + X + "," + Y + "," + Z + ")";
    }

    public struct Scale3d
    {
        public double X, Y, Z;
        public Scale3d(double s) { X = Y = Z = s; }
        public Scale3d(double x, double y, double z) { X = x; Y = y; Z = z; }
    }

    /// <summary>Affine transform held as a 4x4 matrix acting on column vectors.</summary>
    public struct Matrix3d
    {
        internal double[] M; // row-major 16; null means identity
        internal double this[int r, int c] => M == null ? (r == c ? 1 : 0) : M[r * 4 + c];
        public static Matrix3d Identity => new Matrix3d();
        public static Matrix3d Displacement(Vector3d v) => FromRows(1, 0, 0, v.X, 0, 1, 0, v.Y, 0, 0, 1, v.Z);
        public static Matrix3d Scaling(double s, Point3d c) =>
            FromRows(s, 0, 0, c.X * (1 - s), 0, s, 0, c.Y * (1 - s), 0, 0, s, c.Z * (1 - s));
        public static Matrix3d Rotation(double a, Vector3d axis, Point3d c)
        {
            var u = axis.GetNormal();
            double cs = Math.Cos(a), sn = Math.Sin(a), t = 1 - cs;
            var r = FromRows(
                t * u.X * u.X + cs, t * u.X * u.Y - sn * u.Z, t * u.X * u.Z + sn * u.Y, 0,
                t * u.X * u.Y + sn * u.Z, t * u.Y * u.Y + cs, t * u.Y * u.Z - sn * u.X, 0,
                t * u.X * u.Z - sn * u.Y, t * u.Y * u.Z + sn * u.X, t * u.Z * u.Z + cs, 0);
            return Displacement(c.GetAsVector()) * r * Displacement(-c.GetAsVector());
        }
        static Matrix3d FromRows(params double[] v)
        {
            var m = new double[16];
            Array.Copy(v, m, 12);
            m[15] = 1;
            return new Matrix3d { M = m };
        }
        public static Matrix3d operator *(Matrix3d a, Matrix3d b)
        {
            var m = new double[16];
            for (int r = 0; r < 4; r++)
                for (int c = 0; c < 4; c++)
                    for (int k = 0; k < 4; k++) m[r * 4 + c] += a[r, k] * b[k, c];
            return new Matrix3d { M = m };
        }
        internal Point3d Apply(Point3d p) => new Point3d(
            this[0, 0] * p.X + this[0, 1] * p.Y + this[0, 2] * p.Z + this[0, 3],
            this[1, 0] * p.X + this[1, 1] * p.Y + this[1, 2] * p.Z + this[1, 3],
            this[2, 0] * p.X + this[2, 1] * p.Y + this[2, 2] * p.Z + this[2, 3]);
        internal Vector3d Apply(Vector3d p) => new Vector3d(
            this[0, 0] * p.X + this[0, 1] * p.Y + this[0, 2] * p.Z,
            this[1, 0] * p.X + this[1, 1] * p.Y + this[1, 2] * p.Z,
            this[2, 0] * p.X + this[2, 1] * p.Y + this[2, 2] * p.Z);
        /// <summary>The inverse affine transform: the 3x3 part inverted by cofactors, then the moved origin taken back.</summary>
        public Matrix3d Inverse()
        {
            var m = new double[16];
            double d = this[0, 0] * (this[1, 1] * this[2, 2] - this[1, 2] * this[2, 1])
                     - this[0, 1] * (this[1, 0] * this[2, 2] - this[1, 2] * this[2, 0])
                     + this[0, 2] * (this[1, 0] * this[2, 1] - this[1, 1] * this[2, 0]);
            for (int r = 0; r < 3; r++)
                for (int c = 0; c < 3; c++)
                    m[r * 4 + c] = (this[(c + 1) % 3, (r + 1) % 3] * this[(c + 2) % 3, (r + 2) % 3]
                                  - this[(c + 1) % 3, (r + 2) % 3] * this[(c + 2) % 3, (r + 1) % 3]) / d;
            for (int r = 0; r < 3; r++)
                m[r * 4 + 3] = -(m[r * 4] * this[0, 3] + m[r * 4 + 1] * this[1, 3] + m[r * 4 + 2] * this[2, 3]);
            m[15] = 1;
            return new Matrix3d { M = m };
        }
        /// <summary>Length scale of the transform (cube root of the determinant's magnitude).</summary>
        internal double ScaleFactor
        {
            get
            {
                double d = this[0, 0] * (this[1, 1] * this[2, 2] - this[1, 2] * this[2, 1])
                         - this[0, 1] * (this[1, 0] * this[2, 2] - this[1, 2] * this[2, 0])
                         + this[0, 2] * (this[1, 0] * this[2, 1] - this[1, 1] * this[2, 0]);
                return Math.Pow(Math.Abs(d), 1.0 / 3);
            }
        }
        /// <summary>True when the transform mirrors (negative determinant in the XY plane).</summary>
        internal bool Mirrors => this[0, 0] * this[1, 1] - this[0, 1] * this[1, 0] < 0;
    }

    public class Plane : IDisposable
    {
        internal Point3d PointOnPlane { get; }
        public Vector3d Normal { get; }
        internal Vector3d U => Math.Abs(Normal.Z - 1) < 1e-12 ? Vector3d.XAxis : Normal.GetPerpendicularVector();
        internal Vector3d V => Normal.GetNormal().CrossProduct(U);
        public Plane() : this(Point3d.Origin, Vector3d.ZAxis) { }
        public Plane(Point3d origin, Vector3d normal) { PointOnPlane = origin; Normal = normal; }
        public Plane(Point3d origin, Vector3d uAxis, Vector3d vAxis) : this(origin, uAxis.CrossProduct(vAxis).GetNormal()) { }
        public void Dispose() { }
    }

    public class Point3dCollection : System.Collections.ObjectModel.Collection<Point3d>, IDisposable
    {
        public void Dispose() { }
        public Point3dCollection() { }
        public Point3dCollection(Point3d[] pts) { foreach (var p in pts) Add(p); }
    }

    public class DoubleCollection : System.Collections.ObjectModel.Collection<double>
    {
        public DoubleCollection() { }
        public DoubleCollection(double[] v) { foreach (var d in v) Add(d); }
    }

    public abstract class Curve2d
    {
        internal abstract Point2d At(double t); // t in [0,1] from start to end
        public Point2d StartPoint => At(0);
        public Point2d EndPoint => At(1);
        public Point2d[] GetSamplePoints(int n)
        {
            if (n < 2) n = 2;
            var r = new Point2d[n];
            for (int i = 0; i < n; i++) r[i] = At((double)i / (n - 1));
            return r;
        }
    }

    public class LineSegment2d : Curve2d
    {
        readonly Point2d s, e;
        public LineSegment2d(Point2d start, Point2d end) { s = start; e = end; }
        internal override Point2d At(double t) => new Point2d(s.X + (e.X - s.X) * t, s.Y + (e.Y - s.Y) * t);
        public double Length => s.GetDistanceTo(e);
    }

    /// <summary>Arc in the XY plane; angles are measured from the X axis, clockwise when IsClockWise.</summary>
    public class CircularArc2d : Curve2d
    {
        public Point2d Center { get; }
        public double Radius { get; }
        public double StartAngle { get; }
        public double EndAngle { get; }
        internal bool IsClockWise { get; }
        internal CircularArc2d(Point2d c, double r, double a0, double a1, bool cw) { Center = c; Radius = r; StartAngle = a0; EndAngle = a1; IsClockWise = cw; }
        internal override Point2d At(double t)
        {
            double a = StartAngle + (EndAngle - StartAngle) * t;
            if (IsClockWise) a = -a;
            return new Point2d(Center.X + Radius * Math.Cos(a), Center.Y + Radius * Math.Sin(a));
        }
        public double GetLength(double fromParam, double toParam) => Math.Abs(toParam - fromParam) * Radius;
    }

    /// <summary>Arc in the plane of Normal; angles are measured from ReferenceVector counterclockwise about Normal.</summary>
    public class CircularArc3d : IDisposable
    {
        public void Dispose() { }
        public Point3d Center { get; }
        public Vector3d Normal { get; }
        public Vector3d ReferenceVector { get; }
        public double Radius { get; }
        public double StartAngle { get; }
        public double EndAngle { get; }
        public CircularArc3d(Point3d center, Vector3d normal, Vector3d referenceVector, double radius, double startAngle, double endAngle)
        {
            Center = center; Normal = normal.GetNormal(); ReferenceVector = referenceVector.GetNormal(); Radius = radius; StartAngle = startAngle; EndAngle = endAngle;
        }
        internal Point3d At(double a) => Center + (ReferenceVector * Math.Cos(a) + Normal.CrossProduct(ReferenceVector) * Math.Sin(a)) * Radius;
        public Point3d StartPoint => At(StartAngle);
        public Point3d EndPoint => At(EndAngle);
    }
}
