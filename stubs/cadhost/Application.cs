// Stand-in for the host API (not the real host): application, documents, system variables.
using System;
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static class Application
    {
        public static DocumentCollection DocumentManager => Core.Application.DocumentManager;
        public static object GetSystemVariable(string name) => Core.Application.GetSystemVariable(name);
        public static void SetSystemVariable(string name, object value) => Core.Application.SetSystemVariable(name, value);
        public static Version Version => Core.Application.Version;
    }

    public class DocumentCollection
    {
        internal readonly List<Document> docs = new List<Document>();
        internal Document active;
        public Document MdiActiveDocument
        {
            get => active;
            set { active = value; HostApplicationServices.WorkingDatabase = value?.Database; }
        }
        /// <summary>A new document from the template (an empty drawing when the template is not found); it becomes active.</summary>
        public Document Add(string templateFileName)
        {
            var db = new Database(true, false);
            if (!string.IsNullOrEmpty(templateFileName) && System.IO.File.Exists(templateFileName))
            {
                db.ReadDwgFile(templateFileName, System.IO.FileShare.Read, false, null);
                db.Filename = "";
            }
            return Open(db, "Drawing" + (docs.Count + 1) + ".dwg");
        }
        internal Document Open(Database db, string name)
        {
            var d = new Document(db, name);
            docs.Add(d);
            MdiActiveDocument = d;
            return d;
        }
        internal void Close(Document d)
        {
            docs.Remove(d);
            if (active == d) MdiActiveDocument = docs.Count > 0 ? docs[docs.Count - 1] : null;
        }
    }

    public sealed class DocumentLock : IDisposable
    {
        public void Dispose() { }
    }

    public class UnknownCommandEventArgs : EventArgs { }

    public class Document
    {
        public Database Database { get; }
        public Editor Editor { get; }
        public string Name { get; internal set; }
        /// <summary>
        /// This is always false in this stub, while AutoCAD reports true for a drawing opened
        /// read-only.
        /// </summary>
        public bool IsReadOnly => false;
        public TransactionManager TransactionManager => Database.TransactionManager;
        internal Document(Database db, string name) { Database = db; Name = name; Editor = new Editor(this); }
        /// <summary>
        /// LockDocument hands out a lock whose Dispose does nothing, so the document is never
        /// actually locked in this stub, unlike AutoCAD, where the lock holds until it is disposed.
        /// </summary>
        public DocumentLock LockDocument() => new DocumentLock();
        /// <summary>Closes the document without saving; another one becomes active (a new one if none is left).</summary>
        public void CloseAndDiscard()
        {
            Core.Application.DocumentManager.Close(this);
            if (Core.Application.DocumentManager.MdiActiveDocument == null) Core.Application.DocumentManager.Add(null);
        }
        /// <summary>The document's database (null once the document is closed).</summary>
        public Database TryGetDatabase() => Core.Application.DocumentManager.docs.Contains(this) ? Database : null;
        /// <summary>Queued: the host runs the string after the current command returns.</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand) =>
            CadHost.Host.Queue(command);
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    /// <summary>The application: documents and system variables (a table with defaults).</summary>
    public static class Application
    {
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
        /// <summary>
        /// Only the names in this table exist here and any other name throws, while AutoCAD knows
        /// hundreds of system variables.
        /// </summary>
        internal static readonly Dictionary<string, object> Variables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            ["TRUSTEDPATHS"] = "", ["SDI"] = 0, ["FILEDIA"] = 1, ["BACKGROUNDPLOT"] = 2, ["ACADVER"] = "24.0s (stand-in)",
            ["VIEWDIR"] = new Geometry.Point3d(0, 0, 1), ["DIMBLK"] = "",
        };
        public static object GetSystemVariable(string name) =>
            Variables.TryGetValue(name, out var v) ? v : throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "unknown variable " + name);
        public static void SetSystemVariable(string name, object value)
        {
            if (!Variables.ContainsKey(name)) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "unknown variable " + name);
            Variables[name] = value;
            // naming an arrowhead loads its block into the working drawing
            if (string.Equals(name, "DIMBLK", StringComparison.OrdinalIgnoreCase) && value is string arrow)
                HostApplicationServices.WorkingDatabase?.LoadArrowBlock(arrow);
        }
        /// <summary>
        /// The version is fixed at 24.0 here, where AutoCAD gives the version of the running
        /// program.
        /// </summary>
        public static Version Version => new Version(24, 0);
    }
}
