// Stand-in for the host API (not the real host): the boundary walk of a region (faces, loops, vertices).
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.BoundaryRepresentation
{
    /// <summary>A region as one face whose loops are the region's loops.</summary>
    public class Brep : IDisposable
    {
        readonly Region region;
        public Brep(Entity entity) { region = entity as Region ?? throw new Runtime.Exception(Runtime.ErrorStatus.NotApplicable); }
        public IEnumerable<Face> Faces => new[] { new Face(region.Loops().Select(l => new BoundaryLoop(l)).ToList()) };
        public void Dispose() { }
    }

    public class Face
    {
        public IEnumerable<BoundaryLoop> Loops { get; }
        internal Face(List<BoundaryLoop> loops) { Loops = loops; }
    }

    public class BoundaryLoop
    {
        readonly List<Seg> segs;
        internal BoundaryLoop(List<Seg> segs) { this.segs = segs; }
        public IEnumerable<Vertex> Vertices => segs.Select(s => new Vertex(s.A)).ToList();
    }

    public class Vertex
    {
        public Point3d Point { get; }
        internal Vertex(Point3d p) { Point = p; }
    }
}
