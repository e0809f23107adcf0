// Stand-in for the host API (not the real host): the geometry shared by the curves. Every curve is seen as a
// chain of segments, each a straight piece or a circular arc (bulge = tan(sweep/4), positive counterclockwise)
// in a plane parallel to XY.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.Geometry
{
    internal struct Seg
    {
        public Point3d A, B;
        public double Bulge;
        public Seg(Point3d a, Point3d b, double bulge) { A = a; B = b; Bulge = bulge; }
        public bool IsArc => Math.Abs(Bulge) > 1e-12;
        double Chord => Math.Sqrt((B.X - A.X) * (B.X - A.X) + (B.Y - A.Y) * (B.Y - A.Y));
        public double Sweep => 4 * Math.Atan(Bulge);
        public double Radius => Chord / 2 * (1 + Bulge * Bulge) / (2 * Math.Abs(Bulge));
        public Point3d Center
        {
            get
            {
                double c = Chord, h = c / 2 * (1 - Bulge * Bulge) / (2 * Bulge);
                double nx = -(B.Y - A.Y) / c, ny = (B.X - A.X) / c; // left normal
                return new Point3d((A.X + B.X) / 2 + nx * h, (A.Y + B.Y) / 2 + ny * h, A.Z);
            }
        }
        public double StartAngle { get { var c = Center; return Math.Atan2(A.Y - c.Y, A.X - c.X); } }
        public double Length => IsArc ? Radius * Math.Abs(Sweep) : A.DistanceTo(B);
        public Point3d At(double t)
        {
            if (!IsArc) return new Point3d(A.X + (B.X - A.X) * t, A.Y + (B.Y - A.Y) * t, A.Z + (B.Z - A.Z) * t);
            var c = Center; double r = Radius, a = StartAngle + Sweep * t;
            return new Point3d(c.X + r * Math.Cos(a), c.Y + r * Math.Sin(a), A.Z + (B.Z - A.Z) * t);
        }
        /// <summary>Derivative by t (0..1 over the segment).</summary>
        public Vector3d Tangent(double t)
        {
            if (!IsArc) return B - A;
            double a = StartAngle + Sweep * t, k = Radius * Sweep;
            return new Vector3d(-Math.Sin(a) * k, Math.Cos(a) * k, B.Z - A.Z);
        }
        /// <summary>Position (0..1) of the point nearest to p; with extend a line runs on both ways and an arc is a full circle.</summary>
        public double Nearest(Point3d p, bool extend)
        {
            if (!IsArc)
            {
                var d = B - A; double l2 = d.X * d.X + d.Y * d.Y + d.Z * d.Z;
                if (l2 == 0) return 0;
                double t = (p - A).DotProduct(d) / l2;
                return extend ? t : Math.Max(0, Math.Min(1, t));
            }
            double tt = ArcT(Math.Atan2(p.Y - Center.Y, p.X - Center.X));
            if (extend || (tt >= 0 && tt <= 1)) return tt;
            return p.DistanceTo(A) <= p.DistanceTo(B) ? 0 : 1;
        }
        /// <summary>Position of the angle on the arc: 0..1 inside the sweep, beyond it outside (by the shorter way round).</summary>
        public double ArcT(double angle)
        {
            double s = Sweep, d = CurveMath.Norm((angle - StartAngle) * Math.Sign(s));
            double t = d / Math.Abs(s);
            if (t > 1 + 1e-9 && (2 * Math.PI - d) < (d - Math.Abs(s))) t = -(2 * Math.PI - d) / Math.Abs(s);
            return t;
        }
        /// <summary>The piece of the segment between positions t0 and t1.</summary>
        public Seg Part(double t0, double t1) => new Seg(At(t0), At(t1), IsArc ? Math.Tan(Sweep * (t1 - t0) / 4) : 0);
        public Seg Reverse() => new Seg(B, A, -Bulge);
    }

    internal static class CurveMath
    {
        public const double Eps = 1e-8;
        /// <summary>Angle in [0, 2pi).</summary>
        public static double Norm(double a)
        {
            a %= 2 * Math.PI;
            if (a < 0) a += 2 * Math.PI;
            return a;
        }
        public static double BulgeOf(double sweep) => Math.Tan(sweep / 4);

        public static double Length(IList<Seg> segs) => segs.Sum(s => s.Length);

        /// <summary>Segment index and position (0..1) at a distance along the chain.</summary>
        public static (int, double) AtDist(IList<Seg> segs, double d)
        {
            for (int i = 0; i < segs.Count; i++)
            {
                double l = segs[i].Length;
                if (d <= l + Eps || i == segs.Count - 1) return (i, l == 0 ? 0 : Math.Min(1, d / l));
                d -= l;
            }
            return (0, 0);
        }

        /// <summary>Segment index, position and distance from p of the nearest point of the chain.</summary>
        public static (int, double, double) Nearest(IList<Seg> segs, Point3d p, bool extend)
        {
            int bi = 0; double bt = 0, bd = double.MaxValue;
            for (int i = 0; i < segs.Count; i++)
            {
                bool ext = extend && segs.Count == 1;
                double t = segs[i].Nearest(p, ext);
                if (extend && segs.Count > 1 && !segs[i].IsArc && ((i == 0 && t < 0) || (i == segs.Count - 1 && t > 1)))
                    t = segs[i].Nearest(p, true);
                double d = segs[i].At(t).DistanceTo(p);
                if (d < bd - 1e-12) { bd = d; bi = i; bt = t; }
            }
            return (bi, bt, bd);
        }

        public static double DistTo(IList<Seg> segs, int i, double t)
        {
            double d = 0;
            for (int k = 0; k < i; k++) d += segs[k].Length;
            return d + segs[i].Length * t;
        }

        /// <summary>Signed area enclosed by a closed chain (counterclockwise positive).</summary>
        public static double SignedArea(IList<Seg> segs)
        {
            double a = 0;
            foreach (var s in segs)
            {
                a += (s.A.X * s.B.Y - s.B.X * s.A.Y) / 2;
                if (s.IsArc) { double r = s.Radius, th = s.Sweep; a += r * r / 2 * (th - Math.Sin(th)); }
            }
            return a;
        }

        /// <summary>Points of the chain that bound it: ends and the arcs' extreme points.</summary>
        public static IEnumerable<Point3d> Hull(IList<Seg> segs)
        {
            foreach (var s in segs)
            {
                yield return s.A; yield return s.B;
                if (!s.IsArc) continue;
                for (int q = 0; q < 4; q++)
                {
                    double t = s.ArcT(q * Math.PI / 2);
                    if (t > 0 && t < 1) yield return s.At(t);
                }
            }
        }

        /// <summary>Intersections of two segments; ext makes a line infinite and an arc a full circle.</summary>
        public static IEnumerable<Point3d> Intersect(Seg a, bool extA, Seg b, bool extB)
        {
            var found = new List<(double, double)>(); // positions on a and b
            if (!a.IsArc && !b.IsArc)
            {
                double dx1 = a.B.X - a.A.X, dy1 = a.B.Y - a.A.Y, dx2 = b.B.X - b.A.X, dy2 = b.B.Y - b.A.Y;
                double den = dx1 * dy2 - dy1 * dx2;
                if (Math.Abs(den) < 1e-14) yield break;
                double ex = b.A.X - a.A.X, ey = b.A.Y - a.A.Y;
                found.Add(((ex * dy2 - ey * dx2) / den, (ex * dy1 - ey * dx1) / den));
            }
            else if (a.IsArc && b.IsArc)
            {
                Point3d c1 = a.Center, c2 = b.Center; double r1 = a.Radius, r2 = b.Radius;
                double dx = c2.X - c1.X, dy = c2.Y - c1.Y, d = Math.Sqrt(dx * dx + dy * dy);
                if (d < 1e-12 || d > r1 + r2 + Eps || d < Math.Abs(r1 - r2) - Eps) yield break;
                double l = (r1 * r1 - r2 * r2 + d * d) / (2 * d), h = Math.Sqrt(Math.Max(0, r1 * r1 - l * l));
                double mx = c1.X + dx * l / d, my = c1.Y + dy * l / d;
                foreach (var sg in h < 1e-12 ? new[] { 0.0 } : new[] { 1.0, -1.0 })
                {
                    double px = mx - sg * h * dy / d, py = my + sg * h * dx / d;
                    found.Add((a.ArcT(Math.Atan2(py - c1.Y, px - c1.X)), b.ArcT(Math.Atan2(py - c2.Y, px - c2.X))));
                }
            }
            else
            {
                bool swap = a.IsArc;
                Seg ln = swap ? b : a, arc = swap ? a : b;
                Point3d c = arc.Center; double r = arc.Radius;
                double dx = ln.B.X - ln.A.X, dy = ln.B.Y - ln.A.Y, fx = ln.A.X - c.X, fy = ln.A.Y - c.Y;
                double qa = dx * dx + dy * dy, qb = 2 * (fx * dx + fy * dy), qc = fx * fx + fy * fy - r * r;
                double disc = qb * qb - 4 * qa * qc;
                if (qa == 0 || disc < -Eps * qa) yield break;
                disc = Math.Sqrt(Math.Max(0, disc));
                foreach (var t in disc < 1e-12 ? new[] { -qb / (2 * qa) } : new[] { (-qb - disc) / (2 * qa), (-qb + disc) / (2 * qa) })
                {
                    double px = ln.A.X + dx * t, py = ln.A.Y + dy * t;
                    double ta = arc.ArcT(Math.Atan2(py - c.Y, px - c.X));
                    found.Add(swap ? (ta, t) : (t, ta));
                }
            }
            foreach (var (ta, tb) in found)
            {
                if (!extA && (ta < -Eps || ta > 1 + Eps)) continue;
                if (!extB && (tb < -Eps || tb > 1 + Eps)) continue;
                yield return a.At(ta);
            }
        }

        /// <summary>Offset of a chain to the right of its direction (left when d is negative); neighbouring pieces
        /// are joined where their offsets meet.</summary>
        public static List<Seg> Offset(IList<Seg> segs, double d, bool closed)
        {
            var r = new List<Seg>();
            foreach (var s in segs)
            {
                if (!s.IsArc)
                {
                    var dir = (s.B - s.A).GetNormal();
                    var n = new Vector3d(dir.Y, -dir.X, 0) * d;
                    r.Add(new Seg(s.A + n, s.B + n, 0));
                }
                else
                {
                    var c = s.Center; double rr = s.Radius, nr = s.Sweep > 0 ? rr + d : rr - d;
                    // An arc whose offset radius would fall to zero or below is dropped, which
                    // leaves a gap in the result.
                    if (nr <= Eps) continue;
                    r.Add(new Seg(c + (s.A - c) * (nr / rr), c + (s.B - c) * (nr / rr), s.Bulge));
                }
            }
            for (int i = 0; i < r.Count; i++)
            {
                int j = i + 1;
                if (j == r.Count) { if (!closed) break; j = 0; }
                Seg p = r[i], q = r[j];
                if (p.B.DistanceTo(q.A) < Eps) continue;
                // Only two straight neighbours are extended or trimmed to meet, so a gap next to
                // an arc stays open, whereas AutoCAD's offset of a polyline joins arc pieces too.
                if (!p.IsArc && !q.IsArc)
                {
                    var x = Intersect(p, true, q, true).ToList();
                    if (x.Count == 1) { p.B = x[0]; q.A = x[0]; r[i] = p; r[j] = q; }
                }
            }
            return r;
        }

        public static Point3d CircleThrough(Point3d a, Point3d b, Point3d c)
        {
            double d = 2 * (a.X * (b.Y - c.Y) + b.X * (c.Y - a.Y) + c.X * (a.Y - b.Y));
            double a2 = a.X * a.X + a.Y * a.Y, b2 = b.X * b.X + b.Y * b.Y, c2 = c.X * c.X + c.Y * c.Y;
            return new Point3d((a2 * (b.Y - c.Y) + b2 * (c.Y - a.Y) + c2 * (a.Y - b.Y)) / d,
                               (a2 * (c.X - b.X) + b2 * (a.X - c.X) + c2 * (b.X - a.X)) / d, a.Z);
        }
    }
}
