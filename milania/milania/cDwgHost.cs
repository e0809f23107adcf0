/*
 * Supplies an AutoCAD database host whose first construction passes a zero pointer to a native
 * acdb export, and whose file lookup resolves only compiled shape files. FindFile answers with a
 * full path when such a file exists and an empty string in every other case.
 */
using System;
using System.Windows;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
namespace milania
{
    class cDwgHost : HostApplicationServices
    {
        [DllImport("acdb18.dll", CallingConvention=CallingConvention.Cdecl, EntryPoint="acdbSetDefaultAcGiContext")]
        public extern static IntPtr acdbSetDefaultAcGiContext (IntPtr context);

        /// <summary>
        /// Static, so the native call in the constructor runs for the first instance only.
        /// </summary>
        static bool _initialized;
        public cDwgHost ()
        {
            if (!_initialized)
            {
                acdbSetDefaultAcGiContext(IntPtr.Zero);
                _initialized = true;
			}
        }
        public override string FindFile(string fileName, Autodesk.AutoCAD.DatabaseServices.Database database, Autodesk.AutoCAD.DatabaseServices.FindFileHint hint)
        {
            // Every hint other than CompiledShapeFile falls to the empty-string branch.
            if (hint == Autodesk.AutoCAD.DatabaseServices.FindFileHint.CompiledShapeFile )
            {
                // FileInfo resolves a relative name against the current directory, so "a.shx" is
                // checked there as a full path.
                System.IO.FileInfo fileInfo = new System.IO.FileInfo(fileName);
                if (System.IO.File.Exists(fileInfo.FullName))
                {
                    return fileInfo.FullName;
                }
                else
                {
                    return "";
                }
            }
            else
            {
                return "";
            }
        }
    }
}
