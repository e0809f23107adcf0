// Stand-in for the host API (not the real host): the drawing file in the stand-in's own plain text format, and
// copying objects between databases.
//
// Format (UTF-8 text):
//   CADHOST DRAWING 1
//   database                      the database's own fields follow
//   object <hex handle> <type>    a database object; <type> is the class name (namespace left out for
//                                 Autodesk.AutoCAD.DatabaseServices), the object's fields follow
//     <field> <value>             one per line, indented; fields left out keep their defaults
// Reading starts from a new drawing's standard objects (block table 1, layer table 2, ..., model space 8);
// objects of the file replace those of the same handle, and an entity or record whose ownerId names a block
// or table that does not list it is appended there, so a hand-written file may hold just its entities.
// Values: ~ (null), "text" (with \\ \" \n \r \t escapes), numbers, true/false, enum names, #<hex> (an object of
// the drawing, #0 none), (x y z) points and vectors, [a b ...] lists, {name=value ...} other structures and objects
// of no drawing (a leader's text), and <type>:<value> where the field's type is object.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Text;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        const string Header = "CADHOST DRAWING 1";
        const string Ns = "Autodesk.AutoCAD.DatabaseServices.";
        static readonly string[] Transient = { "objects", "TransactionManager", "Filename", "db", "openMode", "handle", "IsDisposed" };

        static IEnumerable<FieldInfo> Fields(Type t) => DBObject.Fields(t).Where(f => !Transient.Contains(Name(f)));
        static string Name(FieldInfo f) => f.Name.StartsWith("<") ? f.Name.Substring(1, f.Name.IndexOf('>') - 1) : f.Name;

        /// <summary>Replaces this database's content with the drawing file's.</summary>
        public void ReadDwgFile(string fileName, FileShare fileSharing, bool allowCPConversion, string password)
        {
            if (!File.Exists(fileName)) throw new Exception(ErrorStatus.FileNotFound, fileName);
            var lines = File.ReadAllLines(fileName, Encoding.UTF8);
            if (lines.Length == 0 || lines[0].Trim() != Header) throw new Exception(ErrorStatus.InvalidInput, fileName + " is not a drawing of this host");
            var objs = new Dictionary<long, DBObject>();
            object current = null;
            var sets = new List<(object, string, string)>();
            foreach (var raw in lines.Skip(1))
            {
                var line = raw.Trim();
                if (line.Length == 0) continue;
                var parts = line.Split(new[] { ' ' }, 3, StringSplitOptions.RemoveEmptyEntries);
                if (parts[0] == "database" && !raw.StartsWith(" ")) current = this;
                else if (parts[0] == "object" && !raw.StartsWith(" "))
                {
                    var type = typeof(Database).Assembly.GetType(parts[2].Contains(".") ? parts[2] : Ns + parts[2])
                        ?? throw new Exception(ErrorStatus.InvalidInput, "unknown type " + parts[2]);
                    var o = (DBObject)(type.GetConstructor(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, Type.EmptyTypes, null) != null
                        ? Activator.CreateInstance(type, true) : FormatterServices.GetUninitializedObject(type));
                    o.handle = Convert.ToInt64(parts[1], 16);
                    objs[o.handle] = o;
                    current = o;
                }
                else if (current != null) sets.Add((current, parts[0], line.Substring(parts[0].Length).Trim()));
            }
            Init();
            foreach (var o in objs.Values) { o.db = this; o.openMode = null; objects[o.handle] = o; }
            foreach (var (target, field, text) in sets)
            {
                var f = Fields(target.GetType()).FirstOrDefault(x => Name(x) == field)
                    ?? throw new Exception(ErrorStatus.InvalidInput, "unknown field " + field + " of " + target.GetType().Name);
                int at = 0;
                f.SetValue(target, Parse(text, ref at, f.FieldType, objects));
            }
            foreach (var o in objs.Values.OrderBy(o => o.handle))
            {
                if (o is Entity && o.ownerId.Obj is BlockTableRecord b && !b.entities.Contains(o.ObjectId)) b.entities.Add(o.ObjectId);
                if (o is SymbolTableRecord && o.ownerId.Obj is SymbolTable t && !t.records.Contains(o.ObjectId)) t.records.Add(o.ObjectId);
            }
            nextHandle = Math.Max(nextHandle, objects.Keys.Max() + 1);
            Filename = Path.GetFullPath(fileName);
        }

        public void ReadDwgFile(string fileName, FileOpenMode mode, bool allowCPConversion, string password) =>
            ReadDwgFile(fileName, FileShare.Read, allowCPConversion, password);

        /// <summary>All objects are read at once, so there is nothing left to load.</summary>
        public void CloseInput(bool closeFile) { }

        public void SaveAs(string fileName, DwgVersion version)
        {
            var sb = new StringBuilder(Header + "\n");
            Write(sb, "database", this);
            foreach (var o in objects.Values.OrderBy(o => o.handle)) Write(sb, "object " + o.Handle + " " + (o.GetType().FullName.StartsWith(Ns) ? o.GetType().FullName.Substring(Ns.Length) : o.GetType().FullName), o);
            File.WriteAllText(fileName, sb.ToString(), new UTF8Encoding(false));
            Filename = Path.GetFullPath(fileName);
        }
        static void Write(StringBuilder sb, string head, object o)
        {
            sb.Append(head).Append('\n');
            foreach (var f in Fields(o.GetType())) sb.Append("  ").Append(Name(f)).Append(' ').Append(Format(f.GetValue(o), f.FieldType)).Append('\n');
        }

        static string Num(double d) => d.ToString("R", CultureInfo.InvariantCulture);
        static string Format(object v, Type declared)
        {
            if (v == null) return "~";
            var t = v.GetType();
            if (declared == typeof(object)) return t.FullName + ":" + Format(v, t);
            switch (v)
            {
                case string s: return "\"" + s.Replace("\\", "\\\\").Replace("\"", "\\\"").Replace("\n", "\\n").Replace("\r", "\\r").Replace("\t", "\\t") + "\"";
                case bool b: return b ? "true" : "false";
                case double d: return Num(d);
                case Enum e: return e.ToString().Replace(", ", "|");
                case ObjectId id: return "#" + (id.Obj == null ? "0" : id.Obj.Handle.ToString());
                case DBObject o when o.db != null: return "#" + o.Handle;
                case Point3d p: return "(" + Num(p.X) + " " + Num(p.Y) + " " + Num(p.Z) + ")";
                case Vector3d p: return "(" + Num(p.X) + " " + Num(p.Y) + " " + Num(p.Z) + ")";
                case Point2d p: return "(" + Num(p.X) + " " + Num(p.Y) + ")";
                case System.Drawing.Color c: return c.ToArgb().ToString(CultureInfo.InvariantCulture);
                case IConvertible c when t.IsPrimitive: return c.ToString(CultureInfo.InvariantCulture);
                case IEnumerable list:
                    var et = t.IsArray ? t.GetElementType() : t.GetGenericArguments()[0];
                    return "[" + string.Join(" ", list.Cast<object>().Select(x => Format(x, et))) + "]";
                default:
                    return "{" + string.Join(" ", Fields(t).Select(f => Name(f) + "=" + Format(f.GetValue(v), f.FieldType))) + "}";
            }
        }

        static object Parse(string s, ref int i, Type t, Dictionary<long, DBObject> objs)
        {
            while (i < s.Length && s[i] == ' ') i++;
            if (s[i] == '~') { i++; return null; }
            if (t == typeof(object))
            {
                int c = s.IndexOf(':', i);
                var tn = s.Substring(i, c - i); i = c + 1;
                return Parse(s, ref i, Type.GetType(tn) ?? typeof(Database).Assembly.GetType(tn), objs);
            }
            if (t == typeof(string))
            {
                var sb = new StringBuilder();
                for (i++; s[i] != '"'; i++)
                {
                    if (s[i] != '\\') { sb.Append(s[i]); continue; }
                    i++;
                    sb.Append(s[i] == 'n' ? '\n' : s[i] == 'r' ? '\r' : s[i] == 't' ? '\t' : s[i]);
                }
                i++;
                return sb.ToString();
            }
            if (s[i] == '#')
            {
                var h = Convert.ToInt64(Word(s, ref i).Substring(1), 16);
                objs.TryGetValue(h, out var o);
                return t == typeof(ObjectId) ? (object)(o == null ? ObjectId.Null : new ObjectId(o)) : o;
            }
            if (s[i] == '(')
            {
                i++;
                var v = new List<double>();
                while (s[i] != ')') { v.Add(double.Parse(Word(s, ref i), CultureInfo.InvariantCulture)); while (s[i] == ' ') i++; }
                i++;
                if (t == typeof(Point2d)) return new Point2d(v[0], v[1]);
                if (t == typeof(Vector3d)) return new Vector3d(v[0], v[1], v[2]);
                return new Point3d(v[0], v[1], v.Count > 2 ? v[2] : 0);
            }
            if (s[i] == '[')
            {
                var et = t.IsArray ? t.GetElementType() : t.GetGenericArguments()[0];
                var items = (IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(et));
                for (i++; ; )
                {
                    while (s[i] == ' ') i++;
                    if (s[i] == ']') { i++; break; }
                    items.Add(Parse(s, ref i, et, objs));
                }
                if (!t.IsArray) return items;
                var arr = Array.CreateInstance(et, items.Count);
                items.CopyTo(arr, 0);
                return arr;
            }
            if (s[i] == '{')
            {
                var o = t.IsValueType ? Activator.CreateInstance(t) : FormatterServices.GetUninitializedObject(t);
                for (i++; ; )
                {
                    while (s[i] == ' ') i++;
                    if (s[i] == '}') { i++; break; }
                    int eq = s.IndexOf('=', i);
                    var name = s.Substring(i, eq - i); i = eq + 1;
                    var f = Fields(t).First(x => Name(x) == name);
                    f.SetValue(o, Parse(s, ref i, f.FieldType, objs));
                }
                return o;
            }
            var w = Word(s, ref i);
            if (t == typeof(bool)) return w == "true";
            if (t.IsEnum) return Enum.Parse(t, w.Replace("|", ","));
            if (t == typeof(System.Drawing.Color)) return System.Drawing.Color.FromArgb(int.Parse(w, CultureInfo.InvariantCulture));
            if (Nullable.GetUnderlyingType(t) is Type u) t = u;
            return t.IsEnum ? Enum.Parse(t, w) : Convert.ChangeType(w, t, CultureInfo.InvariantCulture);
        }
        static string Word(string s, ref int i)
        {
            int st = i;
            while (i < s.Length && " )]}".IndexOf(s[i]) < 0) i++;
            return s.Substring(st, i - st);
        }

        // ---- copying between databases ----

        /// <summary>A new block definition of the source's model space entities.</summary>
        public ObjectId Insert(string blockName, Database dataBase, bool preserveSourceDatabase)
        {
            var bt = (BlockTable)BlockTableId.Obj;
            var id = bt.Find(blockName);
            if (id.IsNull) id = bt.AddRecord(new BlockTableRecord { Name = blockName });
            var btr = (BlockTableRecord)id.Obj;
            foreach (var e in dataBase.ModelSpace.Entities) btr.AppendEntity((Entity)CopyFrom(e));
            return id;
        }

        /// <summary>Copies the objects of this database into the owner (a block or a symbol table) of another; a
        /// symbol table record of an existing name is kept (Ignore) or gets the source's content (Replace). The mapping
        /// gets each source object with its copy, the records brought along with them included.</summary>
        public void WblockCloneObjects(ObjectIdCollection identifiers, ObjectId id, IdMapping mapping, DuplicateRecordCloning cloning, bool deferTranslation)
        {
            var target = id.Obj.db;
            foreach (var src in identifiers)
            {
                if (id.Obj is SymbolTable table && src.Obj is SymbolTableRecord rec)
                {
                    var copy = table.Find(rec.Name);
                    if (copy.IsNull) copy = target.Record(table, rec, mapping);
                    else if (cloning == DuplicateRecordCloning.Replace && rec is BlockTableRecord sb && copy.Obj is BlockTableRecord tb)
                    {
                        foreach (var e in tb.Entities.ToList()) e.MarkErased();
                        foreach (var e in sb.Entities) tb.AppendEntity((Entity)target.CopyFrom(e, mapping));
                    }
                    Pair(mapping, src, copy);
                }
                else mapping.pairs.Add(new IdPair(src, ((BlockTableRecord)id.Obj).AppendEntity((Entity)target.CopyFrom((Entity)src.Obj, mapping))));
            }
        }

        static void Pair(IdMapping mapping, ObjectId key, ObjectId value)
        {
            if (mapping != null && !mapping.pairs.Any(p => p.Key == key)) mapping.pairs.Add(new IdPair(key, value));
        }

        /// <summary>A record like the source one added to the table of this database; a block brings its entities.</summary>
        ObjectId Record(SymbolTable table, SymbolTableRecord rec, IdMapping mapping = null)
        {
            var copy = (SymbolTableRecord)CopyFrom(rec, mapping);
            if (copy is BlockTableRecord b) b.entities = new List<ObjectId>();
            var id = table.AddRecord(copy);
            Pair(mapping, rec.ObjectId, id);
            if (rec is BlockTableRecord sb) foreach (var e in sb.Entities) ((BlockTableRecord)copy).AppendEntity((Entity)CopyFrom(e, mapping));
            return id;
        }

        /// <summary>A copy of an object of another database (a block reference with its attributes), translated.</summary>
        internal DBObject CopyFrom(DBObject o, IdMapping mapping = null)
        {
            var c = (DBObject)o.Clone();
            Translate(c, o.db, mapping);
            if (c is BlockReference br) foreach (var a in br.attributes) Translate(a, o.db, mapping);
            return c;
        }

        /// <summary>Points a copy's references to objects of another database at their copies in the mapping, or at the
        /// records of the same name here (added when missing); other references are dropped. Its layer is added when
        /// missing.</summary>
        void Translate(DBObject c, Database source, IdMapping mapping)
        {
            foreach (var f in Fields(c.GetType()).Where(f => f.FieldType == typeof(ObjectId)))
            {
                var r = ((ObjectId)f.GetValue(c)).Obj;
                if (r == null || r.db == this) continue;
                ObjectId mapped = mapping?.pairs.FirstOrDefault(p => p.Key.Obj == r).Value ?? ObjectId.Null;
                if (mapped.IsNull && r is SymbolTableRecord rec && r.ownerId.Obj is SymbolTable st)
                {
                    var table = (SymbolTable)objects.Values.First(x => x.GetType() == st.GetType());
                    mapped = table.Find(rec.Name);
                    if (mapped.IsNull) mapped = Record(table, rec, mapping);
                    Pair(mapping, r.ObjectId, mapped);
                }
                f.SetValue(c, mapped);
            }
            if (c is Entity e && !((LayerTable)LayerTableId.Obj).Has(e.Layer) && source != null && ((LayerTable)source.LayerTableId.Obj).Find(e.Layer).Obj is LayerTableRecord l)
                Record((LayerTable)LayerTableId.Obj, l, mapping);
        }
    }
}
