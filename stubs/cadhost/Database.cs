// Stand-in for the host API (not the real host): database, handles, object ids, transactions.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// The enumeration here has only ForRead and ForWrite. AutoCAD's OpenMode also has ForNotify.
    /// </summary>
    public enum OpenMode { ForRead = 0, ForWrite = 1 }

    public struct Handle
    {
        public long Value { get; }
        public Handle(long value) { Value = value; }
        public override string ToString() => Value.ToString("X");
    }

    /// <summary>Id of a database-resident object: wraps the object itself.</summary>
    public struct ObjectId
    {
        internal readonly DBObject Obj;
        internal ObjectId(DBObject o) { Obj = o; }
        public static ObjectId Null => default(ObjectId);
        public bool IsNull => Obj == null;
        public bool IsErased => Obj != null && Obj.IsErased;
        public Handle Handle => Obj?.Handle ?? default(Handle);
        public Database Database => Obj?.Database;
        public RXClass ObjectClass => Obj?.GetRXClass();
        /// <summary>
        /// Here OldId is simply the handle value. In AutoCAD it is a number tied to the session,
        /// not the handle.
        /// </summary>
        public long OldId => Obj == null ? 0 : Obj.Handle.Value;
        public DBObject GetObject(OpenMode mode)
        {
            var tm = Database?.TransactionManager ?? throw new Exception(ErrorStatus.NullObjectId);
            return tm.TopTransaction == null ? throw new Exception(ErrorStatus.NoActiveTransactions) : tm.TopTransaction.GetObject(this, mode);
        }
        public DBObject Open(OpenMode mode) => Open(mode, false, false);
        public DBObject Open(OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            if (Obj == null) throw new Exception(ErrorStatus.NullObjectId);
            if (Obj.IsErased && !openErased) throw new Exception(ErrorStatus.WasErased);
            Obj.openMode = mode;
            return Obj;
        }
        public static bool operator ==(ObjectId a, ObjectId b) => ReferenceEquals(a.Obj, b.Obj);
        public static bool operator !=(ObjectId a, ObjectId b) => !ReferenceEquals(a.Obj, b.Obj);
        public override bool Equals(object o) => o is ObjectId i && i == this;
        public override int GetHashCode() => Obj == null ? 0 : Obj.GetHashCode();
        public override string ToString() => "(" + (Obj == null ? "0" : Obj.Handle.Value.ToString()) + ")";
    }

    public class ObjectIdCollection : System.Collections.ObjectModel.Collection<ObjectId>, IDisposable
    {
        /// <summary>
        /// Dispose does nothing in this stub. In AutoCAD, ObjectIdCollection wraps native memory
        /// that Dispose releases.
        /// </summary>
        public void Dispose() { }
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) { foreach (var i in ids) Add(i); }
    }

    public class DBObjectCollection : System.Collections.ObjectModel.Collection<DBObject>, IDisposable
    {
        public void Dispose() { }
    }

    /// <summary>A database object. Its state is copied when a transaction first opens it for write, so that
    /// the transaction can put it back if it ends without Commit.</summary>
    public abstract class DBObject : RXObject
    {
        internal Database db;
        internal long handle;
        internal ObjectId ownerId;
        internal bool erased;
        internal OpenMode? openMode;
        internal List<TypedValue> xdata = new List<TypedValue>();

        public ObjectId ObjectId => db == null ? ObjectId.Null : new ObjectId(this);
        public ObjectId Id => ObjectId;
        public ObjectId OwnerId => ownerId;
        public Handle Handle => new Handle(handle);
        public Database Database => db;
        public bool IsErased => erased;
        public bool IsWriteEnabled => db == null || openMode != OpenMode.ForRead;
        /// <summary>Throws the host's NotOpenForWrite when a database-resident object open for read is changed.</summary>
        internal void W()
        {
            if (!IsWriteEnabled) throw new Exception(ErrorStatus.NotOpenForWrite);
        }
        public void UpgradeOpen()
        {
            if (openMode == OpenMode.ForRead)
            {
                openMode = OpenMode.ForWrite;
                db?.TransactionManager.TopTransaction?.Track(this);
            }
        }
        public void DowngradeOpen() { if (openMode == OpenMode.ForWrite) openMode = OpenMode.ForRead; }
        /// <summary>Erases the object so that a running transaction can bring it back.</summary>
        internal void MarkErased()
        {
            db?.TransactionManager.TopTransaction?.Track(this);
            erased = true;
        }
        public void Erase() => Erase(true);
        public void Erase(bool erasing)
        {
            W();
            if (db == null) throw new Exception(ErrorStatus.NotInDatabase);
            erased = erasing;
        }

        /// <summary>XData of every application; set replaces the data of the applications the buffer names.</summary>
        public ResultBuffer XData
        {
            get => xdata.Count == 0 ? null : new ResultBuffer(xdata.ToArray());
            set
            {
                W();
                var groups = new List<List<TypedValue>>();
                foreach (var tv in value?.AsArray() ?? new TypedValue[0])
                {
                    if (tv.TypeCode == (short)DxfCode.ExtendedDataRegAppName) groups.Add(new List<TypedValue>());
                    else if (groups.Count == 0) throw new Exception(ErrorStatus.BadDxfSequence);
                    groups[groups.Count - 1].Add(tv.Stored());
                }
                foreach (var g in groups)
                {
                    string app = (string)g[0].Value;
                    if (db != null && !db.RegAppTable().Has(app)) throw new Exception(ErrorStatus.RegappIdNotFound, app);
                    var all = XDataGroups();
                    int i = all.FindIndex(x => string.Equals((string)x[0].Value, app, StringComparison.OrdinalIgnoreCase));
                    if (g.Count == 1) { if (i >= 0) all.RemoveAt(i); }
                    else if (i >= 0) all[i] = g;
                    else all.Add(g);
                    xdata = all.SelectMany(x => x).ToList();
                }
            }
        }
        List<List<TypedValue>> XDataGroups()
        {
            var r = new List<List<TypedValue>>();
            foreach (var tv in xdata)
            {
                if (tv.TypeCode == (short)DxfCode.ExtendedDataRegAppName) r.Add(new List<TypedValue>());
                r[r.Count - 1].Add(tv);
            }
            return r;
        }

        /// <summary>Called when the object has become resident (owned sub-objects follow it).</summary>
        internal virtual void OnAdded() { }

        /// <summary>A copy that is not in any database.</summary>
        public override object Clone()
        {
            var c = (DBObject)Copy();
            c.db = null; c.handle = 0; c.ownerId = ObjectId.Null; c.erased = false; c.openMode = null;
            return c;
        }

        // ---- state copy used by Clone and by transaction rollback ----
        static readonly Dictionary<Type, FieldInfo[]> fields = new Dictionary<Type, FieldInfo[]>();
        internal static FieldInfo[] Fields(Type t)
        {
            lock (fields)
            {
                if (fields.TryGetValue(t, out var r)) return r;
                var l = new List<FieldInfo>();
                for (var b = t; b != null && b != typeof(object); b = b.BaseType)
                    l.AddRange(b.GetFields(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly));
                return fields[t] = l.ToArray();
            }
        }
        static object CopyValue(object v)
        {
            if (v is IList && v.GetType().IsGenericType) return Activator.CreateInstance(v.GetType(), v);
            if (v is ICopyable c) return c.Copy();
            return v;
        }
        /// <summary>Copy of the object's own state: lists and copyable parts are duplicated.</summary>
        internal object Copy()
        {
            var c = MemberwiseClone();
            foreach (var f in Fields(GetType())) f.SetValue(c, CopyValue(f.GetValue(this)));
            return c;
        }
        internal void RestoreFrom(DBObject snap)
        {
            foreach (var f in Fields(GetType())) f.SetValue(this, CopyValue(f.GetValue(snap)));
        }
        public override string ToString() => GetType().Name + " " + Handle;
    }

    /// <summary>Parts of an object's state that are copied with it.</summary>
    internal interface ICopyable { object Copy(); }

    /// <summary>Source ids and the ids of their copies, from WblockCloneObjects.</summary>
    public class IdMapping : IDisposable
    {
        internal readonly List<IdPair> pairs = new List<IdPair>();
        public IdPair this[ObjectId key] => pairs.FirstOrDefault(p => p.Key == key) is var p && !p.Key.IsNull ? p : throw new Exception(ErrorStatus.KeyNotFound);
        public void Dispose() { }
    }

    public struct IdPair
    {
        public ObjectId Key { get; }
        public ObjectId Value { get; }
        internal IdPair(ObjectId key, ObjectId value) { Key = key; Value = value; }
    }

    /// <summary>
    /// Only Ignore and Replace exist here. AutoCAD's enumeration has further members, such as
    /// MangleName and XrefMangleName.
    /// </summary>
    public enum DuplicateRecordCloning { Ignore = 1, Replace = 2 }

    public class Transaction : DisposableWrapper
    {
        readonly TransactionManager tm;
        internal readonly Transaction parent;
        bool ended;
        // objects opened here with their open mode before; state copies of objects first opened for write here
        readonly Dictionary<DBObject, OpenMode?> opened = new Dictionary<DBObject, OpenMode?>();
        internal readonly Dictionary<DBObject, DBObject> saved = new Dictionary<DBObject, DBObject>();
        internal readonly HashSet<DBObject> created = new HashSet<DBObject>();

        internal Transaction(TransactionManager tm, Transaction parent) { this.tm = tm; this.parent = parent; }

        bool Saved(DBObject o) => saved.ContainsKey(o) || (parent != null && parent.Saved(o));
        internal void Track(DBObject o)
        {
            if (!created.Contains(o) && !Saved(o)) saved[o] = (DBObject)o.Copy();
        }

        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => GetObject(id, mode, openErased, false);
        /// <summary>
        /// forceOpenOnLockedLayer is ignored, and this stub never checks layer locks. AutoCAD
        /// refuses to open an entity on a locked layer for write unless that argument is true.
        /// </summary>
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            if (ended) throw new Exception(ErrorStatus.NoActiveTransactions);
            var o = id.Obj;
            if (o == null) throw new Exception(ErrorStatus.NullObjectId);
            if (o.db == null) throw new Exception(ErrorStatus.WasErased);
            if (o.erased && !openErased) throw new Exception(ErrorStatus.WasErased);
            if (!opened.ContainsKey(o)) opened[o] = o.openMode;
            if (mode == OpenMode.ForWrite) { o.openMode = OpenMode.ForWrite; Track(o); }
            else if (o.openMode == null) o.openMode = OpenMode.ForRead;
            return o;
        }

        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (add && obj.db == null) throw new Exception(ErrorStatus.NotInDatabase);
            if (!add && obj.db != null) obj.db.Remove(obj);
        }

        internal void Created(DBObject o) { created.Add(o); if (!opened.ContainsKey(o)) opened[o] = null; o.openMode = OpenMode.ForWrite; }

        public void Commit()
        {
            if (ended) throw new Exception(ErrorStatus.NoActiveTransactions);
            End(true);
        }

        public void Abort()
        {
            if (ended) throw new Exception(ErrorStatus.NoActiveTransactions);
            End(false);
        }

        void End(bool commit)
        {
            ended = true;
            tm.Pop(this);
            if (commit && parent != null)
            {
                foreach (var kv in saved) if (!parent.saved.ContainsKey(kv.Key)) parent.saved[kv.Key] = kv.Value;
                parent.created.UnionWith(created);
            }
            if (!commit)
            {
                foreach (var kv in saved) kv.Key.RestoreFrom(kv.Value);
                foreach (var o in created) o.db?.Remove(o);
            }
            foreach (var kv in opened) kv.Key.openMode = kv.Value;
        }

        internal override void OnDispose() { if (!ended) End(false); }
    }

    public class TransactionManager
    {
        internal readonly Database db;
        readonly List<Transaction> stack = new List<Transaction>();
        internal TransactionManager(Database db) { this.db = db; }
        /// <summary>
        /// TopTransaction is internal here. AutoCAD's TransactionManager exposes it as a public
        /// property.
        /// </summary>
        internal Transaction TopTransaction => stack.Count == 0 ? null : stack[stack.Count - 1];
        /// <summary>A transaction started inside an open one commits into it.</summary>
        public Transaction StartTransaction()
        {
            var t = new Transaction(this, TopTransaction);
            stack.Add(t);
            return t;
        }
        internal void Pop(Transaction t) => stack.Remove(t);
        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => GetObject(id, mode, openErased, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer) =>
            (TopTransaction ?? throw new Exception(ErrorStatus.NoActiveTransactions)).GetObject(id, mode, openErased, forceOpenOnLockedLayer);
        public void AddNewlyCreatedDBObject(DBObject obj, bool add) =>
            (TopTransaction ?? throw new Exception(ErrorStatus.NoActiveTransactions)).AddNewlyCreatedDBObject(obj, add);
    }
}
