// Stand-in for the host API (not the real host): texts, block references and attributes, points, 3D polylines.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum TextHorizontalMode { TextLeft = 0, TextCenter = 1, TextRight = 2, TextMid = 4 }
    public enum TextVerticalMode { TextBase = 0, TextBottom = 1, TextVerticalMid = 2, TextTop = 3 }
    public enum AttachmentPoint { TopLeft = 1, MiddleCenter = 5, BaseAlign = 13 }

    /// <summary>Single-line text. Its box is Height high and Height x characters x WidthFactor wide, placed by the
    /// justification around AlignmentPoint (or from Position when left/base justified). A justified text's Position
    /// is computed from AlignmentPoint by AdjustAlignment and when the text is added to a database.</summary>
    public class DBText : Entity
    {
        Point3d position, alignmentPoint;
        string textString = "";
        double height = 2.5, widthFactor = 1, rotation, oblique, thickness;
        TextHorizontalMode hMode; TextVerticalMode vMode;
        ObjectId textStyleId;

        bool Justified => hMode != TextHorizontalMode.TextLeft || vMode != TextVerticalMode.TextBase;
        public Point3d Position { get => position; set { W(); position = value; } }
        public Point3d AlignmentPoint { get => alignmentPoint; set { W(); alignmentPoint = value; } }
        public string TextString { get => textString; set { W(); textString = value ?? ""; } }
        public double Height { get => height; set { W(); height = value; } }
        public double WidthFactor { get => widthFactor; set { W(); widthFactor = value; } }
        public double Rotation { get => rotation; set { W(); rotation = value; } }
        public double Oblique { get => oblique; set { W(); oblique = value; } }
        public double Thickness { get => thickness; set { W(); thickness = value; } }
        public TextHorizontalMode HorizontalMode { get => hMode; set { W(); hMode = value; } }
        public TextVerticalMode VerticalMode { get => vMode; set { W(); vMode = value; } }
        public ObjectId TextStyleId { get => textStyleId; set { W(); textStyleId = value; } }
        internal void CopyText(DBText s)
        {
            position = s.position; alignmentPoint = s.alignmentPoint; textString = s.textString; height = s.height; widthFactor = s.widthFactor;
            rotation = s.rotation; oblique = s.oblique; hMode = s.hMode; vMode = s.vMode; textStyleId = s.textStyleId;
        }
        public void AdjustAlignment(Database alignmentDb) { if (Justified) position = Box()[0]; }
        internal override void OnAdded() => AdjustAlignment(db);

        /// <summary>
        /// This width is only an estimate in this stub: each character counts as Height ×
        /// WidthFactor wide. AutoCAD measures the text box from the glyphs of the text style's
        /// font, so extents and justified positions computed here will differ from the host's.
        /// </summary>
        double BoxWidth => height * textString.Length * widthFactor;
        /// <summary>Corners of the text box (lower left first), turned by Rotation about the insertion point.</summary>
        internal Point3d[] Box()
        {
            double w = BoxWidth, x0 = 0, y0 = 0;
            Point3d at = Justified ? alignmentPoint : position;
            if (Justified)
            {
                if (hMode == TextHorizontalMode.TextCenter || hMode == TextHorizontalMode.TextMid) x0 = -w / 2;
                else if (hMode == TextHorizontalMode.TextRight) x0 = -w;
                if (vMode == TextVerticalMode.TextVerticalMid || hMode == TextHorizontalMode.TextMid && vMode == TextVerticalMode.TextBase) y0 = -height / 2;
                else if (vMode == TextVerticalMode.TextTop) y0 = -height;
            }
            var m = Matrix3d.Rotation(rotation, Vector3d.ZAxis, at);
            return new[] { new Point3d(at.X + x0, at.Y + y0, at.Z), new Point3d(at.X + x0 + w, at.Y + y0, at.Z),
                           new Point3d(at.X + x0 + w, at.Y + y0 + height, at.Z), new Point3d(at.X + x0, at.Y + y0 + height, at.Z) }
                .Select(p => m.Apply(p)).ToArray();
        }
        internal override IEnumerable<Point3d> ExtentPoints() => textString.Length == 0 ? new[] { position } : Box();
        internal override void Transform(Matrix3d m)
        {
            var dir = m.Apply(new Vector3d(Math.Cos(rotation), Math.Sin(rotation), 0));
            position = m.Apply(position); alignmentPoint = m.Apply(alignmentPoint);
            height *= m.ScaleFactor; rotation = CurveMath.Norm(Math.Atan2(dir.Y, dir.X));
        }
        internal override double PlaneZ => position.Z;
        internal override string DxfName => "TEXT";
        internal override string ClassName => "AcDbText";
    }

    public class AttributeDefinition : DBText
    {
        string tag = "", prompt = "";
        public string Tag { get => tag; set { W(); tag = value; } }
        public string Prompt { get => prompt; set { W(); prompt = value; } }
        internal override string DxfName => "ATTDEF";
        internal override string ClassName => "AcDbAttributeDefinition";
    }

    public class AttributeReference : DBText
    {
        string tag = "";
        public string Tag { get => tag; set { W(); tag = value; } }
        /// <summary>Takes the definition's tag, text and look, placed by the block reference's transform.</summary>
        public void SetAttributeFromBlock(AttributeDefinition attributeDefinition, Matrix3d transform)
        {
            W();
            var d = (AttributeDefinition)attributeDefinition.Clone();
            d.Transform(transform);
            tag = d.Tag;
            CopyText(d); CopyProps(d);
        }
        internal override string DxfName => "ATTRIB";
    }

    /// <summary>Attribute references of a block reference, in order.</summary>
    public class AttributeCollection : IEnumerable
    {
        readonly BlockReference owner;
        internal AttributeCollection(BlockReference owner) { this.owner = owner; }
        public int Count => owner.attributes.Count(a => !a.IsErased);
        public ObjectId this[int index] => owner.attributes.Where(a => !a.IsErased).ElementAt(index).ObjectId;
        public ObjectId AppendAttribute(AttributeReference attributeReference)
        {
            owner.W();
            if (owner.db == null) throw new Exception(ErrorStatus.NotInDatabase);
            owner.attributes.Add(attributeReference);
            return owner.db.Add(attributeReference, owner);
        }
        public IEnumerator<ObjectId> GetEnumerator() => owner.attributes.Where(a => !a.IsErased).Select(a => a.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>An insert of a block: its entities drawn through BlockTransform.</summary>
    public class BlockReference : Entity, IContainer
    {
        Point3d position; double rotation; Scale3d scale = new Scale3d(1); Vector3d normal = Vector3d.ZAxis;
        ObjectId blockTableRecord;
        internal List<AttributeReference> attributes = new List<AttributeReference>();

        BlockReference() { }
        public BlockReference(Point3d position, ObjectId blockTableRecord) { this.position = position; this.blockTableRecord = blockTableRecord; }
        public Point3d Position { get => position; set { W(); position = value; } }
        public double Rotation { get => rotation; set { W(); rotation = value; } }
        public Scale3d ScaleFactors { get => scale; set { W(); scale = value; } }
        public Vector3d Normal { get => normal; set { W(); normal = value; } }
        public ObjectId BlockTableRecord { get => blockTableRecord; set { W(); blockTableRecord = value; } }
        public ObjectId DynamicBlockTableRecord => blockTableRecord;
        /// <summary>
        /// IsDynamicBlock is fixed at false in this stub, and DynamicBlockTableRecord is always the
        /// same record as BlockTableRecord. In AutoCAD, a reference to a dynamic block reports
        /// true, and its DynamicBlockTableRecord is the dynamic definition, not the anonymous block
        /// it points to.
        /// </summary>
        public bool IsDynamicBlock => false;
        public string Name => (blockTableRecord.Obj as BlockTableRecord)?.Name ?? "";
        public AttributeCollection AttributeCollection => new AttributeCollection(this);
        void IContainer.Drop(ObjectId id) => attributes.Remove((AttributeReference)id.Obj);
        public override object Clone()
        {
            var c = (BlockReference)base.Clone();
            c.attributes = attributes.Where(a => !a.IsErased).Select(a => (AttributeReference)a.Clone()).ToList();
            return c;
        }
        internal override void OnAdded() { foreach (var a in attributes) if (a.db == null) db.Add(a, this); }

        /// <summary>Block coordinates to drawing: minus the block origin, scaled, turned, moved to Position.</summary>
        public Matrix3d BlockTransform
        {
            get
            {
                var origin = (blockTableRecord.Obj as BlockTableRecord)?.Origin ?? Point3d.Origin;
                var s = new Matrix3d { M = new double[] { scale.X, 0, 0, 0, 0, scale.Y, 0, 0, 0, 0, scale.Z, 0, 0, 0, 0, 1 } };
                // Normal is ignored here: rotation is always about the world Z axis. In AutoCAD,
                // the block transform is built in the reference's object coordinate system, which
                // comes from Normal.
                return Matrix3d.Displacement(position.GetAsVector()) * Matrix3d.Rotation(rotation, Vector3d.ZAxis, Point3d.Origin) * s * Matrix3d.Displacement(-origin.GetAsVector());
            }
        }
        /// <summary>Copies of the block's entities placed by BlockTransform.</summary>
        internal override IEnumerable<Entity> ExplodeParts()
        {
            var m = BlockTransform;
            var r = new List<Entity>();
            if (blockTableRecord.Obj is BlockTableRecord btr)
                foreach (var e in btr.Entities)
                {
                    var c = (Entity)e.Clone();
                    c.Transform(m);
                    if (c.Layer == "0") c.Layer = Layer;
                    r.Add(c);
                }
            return r;
        }
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            var pts = ExplodeParts().Where(e => !(e is AttributeDefinition)).Concat(attributes.Where(a => !a.IsErased))
                .SelectMany(e => { try { var x = e.GeometricExtents; return new[] { x.MinPoint, x.MaxPoint }; } catch (Exception) { return new Point3d[0]; } }).ToList();
            return pts.Count > 0 ? pts : new List<Point3d> { position };
        }
        internal override void Transform(Matrix3d m)
        {
            var dir = m.Apply(new Vector3d(Math.Cos(rotation), Math.Sin(rotation), 0));
            double k = m.ScaleFactor;
            position = m.Apply(position); rotation = CurveMath.Norm(Math.Atan2(dir.Y, dir.X));
            scale = new Scale3d(scale.X * k, scale.Y * k, scale.Z * k);
            foreach (var a in attributes) a.Transform(m);
        }
        internal override double PlaneZ => position.Z;
        internal override string DxfName => "INSERT";
    }

    public class DBPoint : Entity
    {
        Point3d position;
        public DBPoint() { }
        public DBPoint(Point3d position) { this.position = position; }
        public Point3d Position { get => position; set { W(); position = value; } }
        internal override IEnumerable<Point3d> ExtentPoints() => new[] { position };
        internal override void Transform(Matrix3d m) => position = m.Apply(position);
        internal override string DxfName => "POINT";
        internal override string ClassName => "AcDbPoint";
    }

    public enum Poly3dType { SimplePoly = 0 }

    public class PolylineVertex3d : DBObject
    {
        Point3d position;
        PolylineVertex3d() { }
        public PolylineVertex3d(Point3d position) { this.position = position; }
        public Point3d Position { get => position; set { W(); position = value; } }
        internal override string DxfName => "VERTEX";
        internal override string ClassName => "AcDb3dPolylineVertex";
    }

    /// <summary>3D polyline: straight segments through its vertices, which are objects of their own.</summary>
    public class Polyline3d : Curve, IEnumerable, IContainer
    {
        internal List<PolylineVertex3d> vertices = new List<PolylineVertex3d>();
        bool closed;
        public Polyline3d() { }
        public Polyline3d(Poly3dType polyType, Point3dCollection vertices, bool closed)
        {
            foreach (var p in vertices) this.vertices.Add(new PolylineVertex3d(p));
            this.closed = closed;
        }
        public override bool Closed { get => closed; set { W(); closed = value; } }
        public double Length => CurveMath.Length(Segs());
        public override object Clone()
        {
            var c = (Polyline3d)base.Clone();
            c.vertices = vertices.Select(v => (PolylineVertex3d)v.Clone()).ToList();
            return c;
        }
        internal override void OnAdded() { foreach (var v in vertices) if (v.db == null) db.Add(v, this); }
        void IContainer.Drop(ObjectId id) => vertices.Remove((PolylineVertex3d)id.Obj);
        public IEnumerator GetEnumerator() => vertices.Where(v => v.db != null && !v.IsErased).Select(v => v.ObjectId).ToList().GetEnumerator();
        internal override IList<Seg> Segs()
        {
            var p = vertices.Where(v => !v.IsErased).Select(v => v.Position).ToList();
            if (p.Count == 0) throw new Exception(ErrorStatus.InvalidInput, "polyline has no vertices");
            if (p.Count == 1) return new[] { new Seg(p[0], p[0], 0) };
            var r = new List<Seg>();
            for (int i = 0; i + 1 < p.Count; i++) r.Add(new Seg(p[i], p[i + 1], 0));
            if (closed) r.Add(new Seg(p.Last(), p[0], 0));
            return r;
        }
        internal override void Transform(Matrix3d m) { foreach (var v in vertices) v.Position = m.Apply(v.Position); }
        internal override IEnumerable<Entity> ExplodeParts() => Segs().Select(s => { var l = new Line(s.A, s.B); l.CopyProps(this); return (Entity)l; }).ToList();
        internal override string DxfName => "POLYLINE";
        internal override string ClassName => "AcDb3dPolyline";
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum MTextFragmentCallbackStatus { Continue = 1, Terminate = 0 }
    public delegate MTextFragmentCallbackStatus MTextFragmentCallback(MTextFragment fragment, object userData);

    /// <summary>A run of MText: a line's plain text, or one part of a stacked fraction.</summary>
    public class MTextFragment
    {
        public string Text { get; internal set; }
        public Point3d Location { get; internal set; }
        public bool StackTop { get; internal set; }
        public bool StackBottom { get; internal set; }
    }

    /// <summary>Multiline text. Contents keeps the format codes; Text is the plain text (\P becomes a line break).</summary>
    public class MText : Entity
    {
        Point3d location;
        string contents = "";
        double textHeight = 2.5, width, height, rotation;
        AttachmentPoint attachment = AttachmentPoint.TopLeft;
        ObjectId textStyleId;

        public Point3d Location { get => location; set { W(); location = value; } }
        public string Contents { get => contents; set { W(); contents = value ?? ""; } }
        public double TextHeight { get => textHeight; set { W(); textHeight = value; } }
        public double Width { get => width; set { W(); width = value; } }
        public double Height { get => height; set { W(); height = value; } }
        /// <summary>Takes the text as the contents.</summary>
        public void SetContentsRtf(string rtfString) => Contents = rtfString;
        public double Rotation { get => rotation; set { W(); rotation = value; } }
        public AttachmentPoint Attachment { get => attachment; set { W(); attachment = value; } }
        public ObjectId TextStyleId { get => textStyleId; set { W(); textStyleId = value; } }
        public string Text => string.Join("\r\n", Lines().Select(l => string.Concat(l.Select(f => f.StackTop ? f.Text + "/" : f.Text))));
        double LineStep => textHeight * 5 / 3;
        public double ActualHeight => textHeight + (Lines().Count - 1) * LineStep;
        /// <summary>
        /// This width is an estimate in this stub: each character counts as TextHeight wide.
        /// AutoCAD measures ActualWidth from the font's glyphs.
        /// </summary>
        public double ActualWidth => Lines().Select(l => l.Sum(f => f.Text.Length) * textHeight).DefaultIfEmpty(0).Max();

        /// <summary>Contents split into lines of fragments; format codes are dropped, \S top^bottom; gives a stack.</summary>
        List<List<MTextFragment>> Lines()
        {
            var lines = new List<List<MTextFragment>> { new List<MTextFragment>() };
            var sb = new StringBuilder();
            double x = 0;
            void Flush(bool top = false, bool bottom = false)
            {
                if (sb.Length == 0) return;
                int n = lines.Count - 1;
                lines[n].Add(new MTextFragment { Text = sb.ToString(), StackTop = top, StackBottom = bottom,
                    Location = new Point3d(location.X + x, location.Y - textHeight - n * LineStep, location.Z) });
                if (!bottom) x += sb.Length * textHeight;
                sb.Clear();
            }
            var c = contents;
            for (int i = 0; i < c.Length; i++)
            {
                char ch = c[i];
                if (ch == '{' || ch == '}') continue;
                if (ch != '\\' || i + 1 == c.Length) { sb.Append(ch); continue; }
                char code = c[++i];
                switch (code)
                {
                    case 'P': Flush(); lines.Add(new List<MTextFragment>()); x = 0; break;
                    case 'S':
                        Flush();
                        int end = c.IndexOf(';', i);
                        if (end < 0) end = c.Length;
                        var st = c.Substring(i + 1, end - i - 1).Split(new[] { '^', '/', '#' }, 2);
                        sb.Append(st[0]); Flush(true);
                        if (st.Length > 1) { sb.Append(st[1]); Flush(false, true); }
                        i = end;
                        break;
                    case '\\': case '{': case '}': sb.Append(code); break;
                    case '~': sb.Append('\u00A0'); break;
                    case 'L': case 'l': case 'O': case 'o': case 'K': case 'k': break;
                    default: int semi = c.IndexOf(';', i); i = semi < 0 ? c.Length : semi; break;
                }
            }
            Flush();
            return lines;
        }

        public void ExplodeFragments(MTextFragmentCallback value) => ExplodeFragments(value, null);
        public void ExplodeFragments(MTextFragmentCallback value, object userData)
        {
            foreach (var f in Lines().SelectMany(l => l))
                if (value(f, userData) != MTextFragmentCallbackStatus.Continue) return;
        }

        /// <summary>The box of ActualWidth x ActualHeight placed by Attachment around Location.</summary>
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            double w = width > 0 ? width : ActualWidth, h = ActualHeight;
            int a = attachment == AttachmentPoint.BaseAlign ? 1 : (int)attachment;
            double x0 = -w * ((a - 1) % 3) / 2, y0 = -h * (1 - ((a - 1) / 3) / 2.0);
            var m = Matrix3d.Rotation(rotation, Vector3d.ZAxis, location);
            return new[] { new Point3d(location.X + x0, location.Y + y0, location.Z), new Point3d(location.X + x0 + w, location.Y + y0 + h, location.Z) }.Select(p => m.Apply(p));
        }
        internal override void Transform(Matrix3d m)
        {
            var dir = m.Apply(new Vector3d(Math.Cos(rotation), Math.Sin(rotation), 0));
            double k = m.ScaleFactor;
            location = m.Apply(location); textHeight *= k; width *= k; rotation = CurveMath.Norm(Math.Atan2(dir.Y, dir.X));
        }
        internal override double PlaneZ => location.Z;
        internal override string DxfName => "MTEXT";
    }
}
