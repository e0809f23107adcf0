// Stand-in for the host API (not the real host): the command line. Prompts take their answers from the
// host's script (CadHost.Host.Answers); messages go to standard output.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    /// <summary>
    /// Each Get method shows its message with the keyword list, takes one script line and turns it
    /// into a result: a missing line cancels, an empty line gives the default keyword, None or
    /// Cancel, and a keyword gives Keyword status. Point, number and keyword prompts print an error
    /// and ask again on any other answer, while entity prompts do so on an unknown handle, where
    /// AutoCAD waits for interactive input instead.
    /// </summary>
    public enum PromptStatus { OK = 5100, None = 5000, Cancel = -5002, Error = -5001, Keyword = -5005, Other = 5028 }

    internal class Keyword
    {
        public string GlobalName { get; }
        public string LocalName { get; }
        internal Keyword(string g, string l) { GlobalName = g; LocalName = l; }
    }

    public class KeywordCollection
    {
        readonly List<Keyword> list = new List<Keyword>();
        public string Default { get; set; }
        public void Add(string globalName) => Add(globalName, globalName);
        public void Add(string globalName, string localName) => list.Add(new Keyword(globalName, localName));
        /// <summary>
        /// The display name is dropped in this stub, so prompts list the local name, while AutoCAD
        /// shows the display name in the prompt.
        /// </summary>
        public void Add(string globalName, string localName, string displayName) => Add(globalName, localName);
        /// <summary>The keyword an answer names (whole or as a prefix of its local or global name), or null.</summary>
        internal string Match(string answer)
        {
            if (string.IsNullOrEmpty(answer)) return null;
            var k = list.FirstOrDefault(x => string.Equals(x.LocalName, answer, StringComparison.OrdinalIgnoreCase) || string.Equals(x.GlobalName, answer, StringComparison.OrdinalIgnoreCase))
                 ?? list.FirstOrDefault(x => x.LocalName.StartsWith(answer, StringComparison.OrdinalIgnoreCase));
            return k?.GlobalName;
        }
        internal string Shown => list.Count == 0 ? "" : " [" + string.Join("/", list.Select(k => k.LocalName)) + "]";
    }

    public abstract class PromptOptions
    {
        public string Message { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public bool AllowNone { get; set; }
        protected PromptOptions(string message) { Message = message; }
    }

    public class PromptPointOptions : PromptOptions { public PromptPointOptions(string message) : base(message) { } }
    public class PromptDistanceOptions : PromptOptions { public PromptDistanceOptions(string message) : base(message) { } }
    public class PromptKeywordOptions : PromptOptions { public PromptKeywordOptions(string message) : base(message) { } }
    public class PromptStringOptions : PromptOptions
    {
        public bool AllowSpaces { get; set; }
        public PromptStringOptions(string message) : base(message) { }
    }
    public class PromptEntityOptions : PromptOptions
    {
        public PromptEntityOptions(string message) : base(message) { }
    }
    public class PromptSelectionOptions : PromptOptions
    {
        public string MessageForAdding { get => Message; set => Message = value; }
        public PromptSelectionOptions() : base("Select objects: ") { }
    }

    public class PromptResult
    {
        public PromptStatus Status { get; }
        public string StringResult { get; }
        internal PromptResult(PromptStatus s, string str) { Status = s; StringResult = str ?? ""; }
    }
    public class PromptPointResult : PromptResult
    {
        public Point3d Value { get; }
        internal PromptPointResult(PromptStatus s, string str, Point3d v) : base(s, str) { Value = v; }
    }
    public class PromptDoubleResult : PromptResult
    {
        public double Value { get; }
        internal PromptDoubleResult(PromptStatus s, string str, double v) : base(s, str) { Value = v; }
    }
    public class PromptEntityResult : PromptResult
    {
        public ObjectId ObjectId { get; }
        internal PromptEntityResult(PromptStatus s, string str, ObjectId id) : base(s, str) { ObjectId = id; }
    }
    public class PromptSelectionResult : PromptResult
    {
        public SelectionSet Value { get; }
        internal PromptSelectionResult(PromptStatus s, SelectionSet v) : base(s, null) { Value = v; }
    }

    public class SelectedObject
    {
        public ObjectId ObjectId { get; }
        internal SelectedObject(ObjectId id) { ObjectId = id; }
    }

    public class SelectionSet : IEnumerable
    {
        readonly List<SelectedObject> items;
        internal SelectionSet(IEnumerable<ObjectId> ids) { items = ids.Select(i => new SelectedObject(i)).ToList(); }
        public int Count => items.Count;
        public SelectedObject this[int index] => items[index];
        public ObjectId[] GetObjectIds() => items.Select(i => i.ObjectId).ToArray();
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>Filter over DXF codes: 0 type names ("*", comma lists, wildcards), 8 layer, 2 block name.</summary>
    public class SelectionFilter
    {
        readonly TypedValue[] values;
        public SelectionFilter(TypedValue[] value) { values = value ?? new TypedValue[0]; }
        /// <summary>
        /// Codes other than 0, 8 and 2 are passed over and restrict nothing in this stub, unlike
        /// AutoCAD, which applies them and its grouping operators.
        /// </summary>
        internal bool Accepts(Entity e)
        {
            foreach (var tv in values)
            {
                string pattern = Convert.ToString(tv.Value, CultureInfo.InvariantCulture);
                switch (tv.TypeCode)
                {
                    case 0: if (!Match(e.GetRXClass().DxfName, pattern)) return false; break;
                    case 8: if (!Match(e.Layer, pattern)) return false; break;
                    case 2: if (!(e is BlockReference br) || !Match(br.Name, pattern)) return false; break;
                }
            }
            return true;
        }
        static bool Match(string name, string pattern) => pattern.Split(',').Any(p =>
            System.Text.RegularExpressions.Regex.IsMatch(name ?? "", "^" + System.Text.RegularExpressions.Regex.Escape(p.Trim()).Replace("\\*", ".*").Replace("\\?", ".") + "$",
                System.Text.RegularExpressions.RegexOptions.IgnoreCase));
    }

    /// <summary>Command line of a document.</summary>
    public class Editor
    {
        readonly Document doc;
        internal Editor(Document doc) { this.doc = doc; }
        public Document Document => doc;
        public Matrix3d CurrentUserCoordinateSystem { get; set; } = Matrix3d.Identity;

        public void WriteMessage(string message) => Console.Out.Write(message);
        public void WriteMessage(string message, params object[] parameter) => Console.Out.Write(string.Format(message, parameter));

        /// <summary>Shows the prompt and takes the next answer line; null when the script has no more.</summary>
        string Ask(PromptOptions o)
        {
            Console.Out.Write((o.Message ?? "").TrimStart('\r', '\n') + o.Keywords.Shown + " ");
            var a = CadHost.Host.NextAnswer();
            Console.Out.WriteLine(a ?? "*Cancel*");
            return a;
        }
        /// <summary>Result of an answer that is empty or a keyword; null for any other answer.</summary>
        static T Common<T>(PromptOptions o, string a, Func<PromptStatus, string, T> make) where T : class
        {
            if (a == null) return make(PromptStatus.Cancel, null);
            if (a.Length == 0)
            {
                if (!string.IsNullOrEmpty(o.Keywords.Default)) return make(PromptStatus.Keyword, o.Keywords.Default);
                return make(o.AllowNone ? PromptStatus.None : PromptStatus.Cancel, null);
            }
            var k = o.Keywords.Match(a);
            return k != null ? make(PromptStatus.Keyword, k) : null;
        }

        internal static bool TryPoint(string s, out Point3d p)
        {
            p = default(Point3d);
            var parts = s.Split(',');
            if (parts.Length < 2 || parts.Length > 3) return false;
            var v = new double[3];
            for (int i = 0; i < parts.Length; i++)
                if (!double.TryParse(parts[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v[i])) return false;
            p = new Point3d(v[0], v[1], v[2]);
            return true;
        }

        public PromptPointResult GetPoint(string message) => GetPoint(new PromptPointOptions(message));
        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            while (true)
            {
                var a = Ask(options);
                var r = Common(options, a, (s, k) => new PromptPointResult(s, k, default(Point3d)));
                if (r != null) return r;
                if (TryPoint(a, out var p)) return new PromptPointResult(PromptStatus.OK, a, p);
                WriteMessage("\nInvalid point.\n");
            }
        }

        public PromptDoubleResult GetDistance(PromptDistanceOptions options) => GetNumber(options);
        public PromptDoubleResult GetDouble(string message) => GetNumber(new PromptDistanceOptions(message));
        PromptDoubleResult GetNumber(PromptOptions options)
        {
            while (true)
            {
                var a = Ask(options);
                var r = Common(options, a, (s, k) => new PromptDoubleResult(s, k, 0));
                if (r != null) return r;
                if (double.TryParse(a.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out var d)) return new PromptDoubleResult(PromptStatus.OK, a, d);
                WriteMessage("\nRequires numeric value.\n");
            }
        }

        public PromptResult GetString(string message) => GetString(new PromptStringOptions(message));
        public PromptResult GetString(PromptStringOptions options)
        {
            var a = Ask(options);
            // An empty answer cancels in this stub, while AutoCAD returns OK with an empty string
            // when Enter is pressed at a string prompt.
            if (a == null || a.Length == 0) return new PromptResult(PromptStatus.Cancel, null);
            return new PromptResult(PromptStatus.OK, options.AllowSpaces ? a : a.Split(' ')[0]);
        }

        public PromptResult GetKeywords(PromptKeywordOptions options)
        {
            while (true)
            {
                var a = Ask(options);
                var r = Common(options, a, (s, k) => new PromptResult(s == PromptStatus.Keyword ? PromptStatus.OK : s, k));
                if (r != null) return r;
                WriteMessage("\nInvalid option keyword.\n");
            }
        }

        /// <summary>An answer names the entity by its hex handle.</summary>
        public PromptEntityResult GetEntity(string message) => GetEntity(new PromptEntityOptions(message));
        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            while (true)
            {
                var a = Ask(options);
                var r = Common(options, a, (s, k) => new PromptEntityResult(s, k, ObjectId.Null));
                if (r != null) return r;
                var id = Find(a.Trim());
                if (!id.IsNull && id.Obj is Entity) return new PromptEntityResult(PromptStatus.OK, null, id);
                WriteMessage("\nNothing selected.\n");
            }
        }

        /// <summary>Model space entity with the hex handle, or Null.</summary>
        ObjectId Find(string hex)
        {
            try
            {
                var id = doc.Database.GetObjectId(false, new Handle(Convert.ToInt64(hex, 16)), 0);
                return id.IsErased ? ObjectId.Null : id;
            }
            catch (System.Exception) { return ObjectId.Null; }
        }

        IEnumerable<Entity> Space => doc.Database.ModelSpace.Entities;
        static PromptSelectionResult Result(IEnumerable<ObjectId> ids)
        {
            var l = ids.ToList();
            return new PromptSelectionResult(l.Count == 0 ? PromptStatus.Error : PromptStatus.OK, l.Count == 0 ? null : new SelectionSet(l));
        }

        public PromptSelectionResult GetSelection() => GetSelection(new PromptSelectionOptions(), null);
        public PromptSelectionResult GetSelection(SelectionFilter filter) => GetSelection(new PromptSelectionOptions(), filter);
        public PromptSelectionResult GetSelection(PromptSelectionOptions options) => GetSelection(options, null);
        /// <summary>An answer of hex handles (spaces or commas between them); objects the filter refuses are left out.</summary>
        public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            var a = Ask(options);
            if (string.IsNullOrWhiteSpace(a)) return new PromptSelectionResult(PromptStatus.Cancel, null);
            var ids = a.Split(new[] { ' ', ',', ';' }, StringSplitOptions.RemoveEmptyEntries).Select(Find)
                .Where(i => !i.IsNull && i.Obj is Entity e && (filter == null || filter.Accepts(e))).Distinct();
            return Result(ids);
        }
        public PromptSelectionResult SelectAll() => SelectAll(null);
        public PromptSelectionResult SelectAll(SelectionFilter filter) => Result(Space.Where(e => filter == null || filter.Accepts(e)).Select(e => e.ObjectId));
        public PromptSelectionResult SelectLast() => Result(Space.Reverse().Take(1).Select(e => e.ObjectId));
        /// <summary>Entities inside the polygon or crossing its edges.</summary>
        public PromptSelectionResult SelectCrossingPolygon(Point3dCollection polygon) => SelectCrossingPolygon(polygon, null);
        public PromptSelectionResult SelectCrossingPolygon(Point3dCollection polygon, SelectionFilter filter)
        {
            var pl = new Polyline();
            for (int i = 0; i < polygon.Count; i++) pl.AddVertexAt(i, new Point2d(polygon[i].X, polygon[i].Y), 0, 0, 0);
            pl.Closed = true;
            return Result(Space.Where(e => (filter == null || filter.Accepts(e)) && Crosses(pl, e)).Select(e => e.ObjectId));
        }
        static bool Crosses(Polyline pl, Entity e)
        {
            var pts = new Point3dCollection();
            pl.IntersectWith(e, Intersect.OnBothOperands, pts, IntPtr.Zero, IntPtr.Zero);
            if (pts.Count > 0) return true;
            try { return Inside(pl, e.GeometricExtents.MinPoint); } catch (System.Exception) { return false; }
        }
        static bool Inside(Polyline pl, Point3d p)
        {
            bool inside = false;
            for (int i = 0, j = pl.NumberOfVertices - 1; i < pl.NumberOfVertices; j = i++)
            {
                Point2d a = pl.GetPoint2dAt(i), b = pl.GetPoint2dAt(j);
                if ((a.Y > p.Y) != (b.Y > p.Y) && p.X < (b.X - a.X) * (p.Y - a.Y) / (b.Y - a.Y) + a.X) inside = !inside;
            }
            return inside;
        }
        /// <summary>
        /// Does nothing in this stub, while AutoCAD makes these ids the document's pickfirst
        /// selection.
        /// </summary>
        public void SetImpliedSelection(ObjectId[] selectedObjects) { }
    }
}
