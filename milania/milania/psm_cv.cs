/*
 * Registers an AutoCAD command that creates a Civil 3D TIN surface named "test" and shows any
 * exception message in a message box.
 */
using System;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using System.IO;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.PlottingServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.GraphicsSystem;
using System.Windows;
using Autodesk.AutoCAD.BoundaryRepresentation;
using System.Windows.Forms;
using Autodesk.Civil.DatabaseServices;

[assembly: Autodesk.AutoCAD.Runtime.CommandClass(typeof(milania.psm_cv))]
namespace milania
{
    public class psm_cv
    {
        /// <summary>
        /// создать TIN-поверхность
        /// </summary>
        [CommandMethod("PSM_CIVIL_MAKE_TRG")]
        public void SurfaceBreaklines()
        {
            try
            {
                // The surface goes into the working database of the open drawing.
                Database db = HostApplicationServices.WorkingDatabase;
                TinSurface.Create(db, "test");
            }
            catch (System.Exception ex)
            {
                // Any exception thrown by Create ends here, so the command returns normally and
                // the user sees only the exception text.
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
        }
    }
}
