// Stand-in for the host API (not the real host): command attributes, plug-in interface, host exception, runtime classes.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [Flags]
    public enum CommandFlags { Modal = 0 }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute
    {
        public string GlobalName { get; }
        public CommandFlags Flags { get; }
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
        public CommandMethodAttribute(string globalName, CommandFlags flags) { GlobalName = globalName; Flags = flags; }
    }

    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
    public sealed class CommandClassAttribute : Attribute
    {
        public Type Type { get; }
        public CommandClassAttribute(Type type) { Type = type; }
    }

    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    public enum ErrorStatus
    {
        OK = 0, NotApplicable, InvalidInput, KeyNotFound, DuplicateKey, WasErased, NotOpenForWrite,
        RegappIdNotFound, NullObjectId, FileNotFound, NoActiveTransactions, NotInDatabase,
        BadDxfSequence, InvalidIndex, InvalidExtents
    }

    /// <summary>The host's exception: derives from System.Exception and carries the host's error status.</summary>
    public class Exception : System.Exception
    {
        public ErrorStatus ErrorStatus { get; }
        public Exception(ErrorStatus status) : base(status.ToString()) { ErrorStatus = status; }
        public Exception(ErrorStatus status, string message) : base(status + ": " + message) { ErrorStatus = status; }
    }

    /// <summary>Runtime class of a host object: Name is the class name ("AcDbLine"), DxfName the DXF type name ("LINE").</summary>
    public sealed class RXClass
    {
        public string Name { get; }
        public string DxfName { get; }
        internal RXClass(string name, string dxfName) { Name = name; DxfName = dxfName; }
    }

    public abstract class DisposableWrapper : IDisposable
    {
        public bool IsDisposed { get; private set; }
        /// <summary>No host object stands behind a wrapper here.</summary>
        public IntPtr UnmanagedObject => IntPtr.Zero;
        public bool IsNull => IsDisposed;
        public void Dispose() { if (!IsDisposed) { IsDisposed = true; OnDispose(); } }
        internal virtual void OnDispose() { }
    }

    public abstract class RXObject : DisposableWrapper, ICloneable
    {
        public RXClass GetRXClass() => new RXClass(ClassName, DxfName);
        public virtual object Clone() => MemberwiseClone();
        internal virtual string ClassName => "AcDb" + GetType().Name;
        internal virtual string DxfName => GetType().Name.ToUpperInvariant();
    }
}
