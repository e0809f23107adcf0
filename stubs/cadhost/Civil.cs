// Stand-in for the host API (not the real host): the few civil-engineering objects the plug-ins read, kept as
// plain containers (pipes and structures of a network, alignments, profile views, surfaces).
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using AcEntity = Autodesk.AutoCAD.DatabaseServices.Entity;
using AcException = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.Civil.DatabaseServices
{
    public abstract class Part : AcEntity
    {
        string networkName = "";
        public string NetworkName { get => networkName; set { W(); networkName = value; } }
    }

    /// <summary>A pipe: straight from StartPoint to EndPoint.</summary>
    public class Pipe : Part
    {
        Point3d startPoint, endPoint;
        double innerDiameterOrWidth;
        public Point3d StartPoint { get => startPoint; set { W(); startPoint = value; } }
        public Point3d EndPoint { get => endPoint; set { W(); endPoint = value; } }
        public double InnerDiameterOrWidth { get => innerDiameterOrWidth; set { W(); innerDiameterOrWidth = value; } }
        public double Length2D => Math.Sqrt(Math.Pow(endPoint.X - startPoint.X, 2) + Math.Pow(endPoint.Y - startPoint.Y, 2));
        internal override IList<Seg> IntersectSegs() => new[] { new Seg(startPoint, endPoint, 0) };
        internal override IEnumerable<Point3d> ExtentPoints() => new[] { startPoint, endPoint };
        internal override void Transform(Matrix3d m) { startPoint = m.Apply(startPoint); endPoint = m.Apply(endPoint); }
        internal override string DxfName => "AECC_PIPE";
    }

    /// <summary>A structure (well) of a network with the ids of the pipes connected to it.</summary>
    public class Structure : Part
    {
        Point3d position;
        string name = "";
        double diameterOrWidth;
        internal List<ObjectId> pipes = new List<ObjectId>();
        public Point3d Position { get => position; set { W(); position = value; } }
        public string Name { get => name; set { W(); name = value; } }
        public double DiameterOrWidth { get => diameterOrWidth; set { W(); diameterOrWidth = value; } }
        public int ConnectedPipesCount => pipes.Count;
        public ObjectId get_ConnectedPipe(int index) => pipes[index];
        internal override IEnumerable<Point3d> ExtentPoints() => new[] { position };
        internal override void Transform(Matrix3d m) => position = m.Apply(position);
        internal override string DxfName => "AECC_STRUCTURE";
    }

    public class Alignment : AcEntity
    {
        internal List<ObjectId> profiles = new List<ObjectId>(), profileViews = new List<ObjectId>();
        internal List<Point3d> path = new List<Point3d>();
        public ObjectIdCollection GetProfileIds() => new ObjectIdCollection(profiles.ToArray());
        public ObjectIdCollection GetProfileViewIds() => new ObjectIdCollection(profileViews.ToArray());
        /// <summary>Distance along the alignment's path to the point nearest to the given one.</summary>
        public double GetDistAtPoint(Point3d point)
        {
            var s = IntersectSegs();
            var (i, t, _) = CurveMath.Nearest(s, point, false);
            return CurveMath.DistTo(s, i, t);
        }
        /// <summary>
        /// The path is made only of straight pieces between consecutive path points, whereas Civil
        /// 3D alignments also hold arcs and spirals.
        /// </summary>
        internal override IList<Seg> IntersectSegs() => path.Zip(path.Skip(1), (a, b) => new Seg(a, b, 0)).ToList();
        internal override IEnumerable<Point3d> ExtentPoints() => path;
        internal override void Transform(Matrix3d m) => path = path.Select(m.Apply).ToList();
        internal override string DxfName => "AECC_ALIGNMENT";
    }

    public class Profile : AcEntity
    {
        string name = "";
        public string Name { get => name; set { W(); name = value; } }
        internal override void Transform(Matrix3d m) { }
        internal override string DxfName => "AECC_PROFILE";
    }

    /// <summary>A profile view: stations run along X from Location, elevations along Y from the base elevation.</summary>
    public class ProfileView : AcEntity
    {
        Point3d location;
        double startStation, baseElevation;
        public Point3d Location { get => location; set { W(); location = value; } }
        public bool FindXYAtStationAndElevation(double station, double elevation, ref double x, ref double y)
        {
            // startStation and baseElevation are never set in this stub, so both stay 0: X is
            // Location.X plus the station and Y is Location.Y plus the elevation, with no vertical
            // exaggeration. Civil 3D applies the view's own start station, datum and vertical
            // scale.
            x = location.X + station - startStation;
            y = location.Y + elevation - baseElevation;
            return true;
        }
        internal override IEnumerable<Point3d> ExtentPoints() => new[] { location };
        internal override void Transform(Matrix3d m) => location = m.Apply(location);
        internal override string DxfName => "AECC_PROFILE_VIEW";
    }

    /// <summary>A surface: the points it was made of.</summary>
    public abstract class Surface : AcEntity
    {
        internal List<Point3d> points = new List<Point3d>();
        /// <summary>Elevation of the nearest surface point; outside a surface without points the host throws.</summary>
        public double FindElevationAtXY(double x, double y)
        {
            if (points.Count == 0) throw new AcException(ErrorStatus.InvalidInput, "point is outside the surface");
            // The stub takes the elevation of the nearest stored point, with no triangulation, so
            // any XY on a surface that has points gets a value. Civil 3D instead interpolates on
            // the TIN triangles and throws for a point outside the surface.
            return points.OrderBy(p => (p.X - x) * (p.X - x) + (p.Y - y) * (p.Y - y)).First().Z;
        }
        internal override IEnumerable<Point3d> ExtentPoints() => points;
        internal override void Transform(Matrix3d m) => points = points.Select(m.Apply).ToList();
    }

    public class TinSurface : Surface
    {
        string name = "";
        public string Name { get => name; set { W(); name = value; } }
        /// <summary>A new empty surface in the model space.</summary>
        public static ObjectId Create(Database database, string surfaceName)
        {
            var s = new TinSurface { name = surfaceName };
            using (var t = database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)t.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(database), OpenMode.ForWrite);
                ms.AppendEntity(s);
                t.Commit();
            }
            return s.ObjectId;
        }
        /// <summary>Contours are not traced here: the result is empty.</summary>
        public ObjectIdCollection ExtractContours(double interval) => new ObjectIdCollection();
        internal override string DxfName => "AECC_TIN_SURFACE";
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public class CivilDocument
    {
        readonly Database db;
        CivilDocument(Database db) { this.db = db; }
        public static CivilDocument GetCivilDocument(Database db) => new CivilDocument(db);
        public ObjectIdCollection GetAlignmentIds() =>
            new ObjectIdCollection(db.ModelSpace.Entities.OfType<DatabaseServices.Alignment>().Select(a => a.ObjectId).ToArray());
    }
}
