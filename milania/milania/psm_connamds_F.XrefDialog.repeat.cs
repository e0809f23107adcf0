/*
 * Opens the external-reference window as a single shared instance kept in psm_vars.frmWA, creating
 * it the first time the command runs.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows.Forms;

using AcadDB = Autodesk.AutoCAD.DatabaseServices;
using AcadAp = Autodesk.AutoCAD.ApplicationServices.Application;
using AcadGe = Autodesk.AutoCAD.Geometry;
using AcadRun = Autodesk.AutoCAD.Runtime;
using AcadED = Autodesk.AutoCAD.EditorInput;




namespace milania
{
    public partial class psm_connamds_F
    {


        [CommandMethod("PSM_REF_DIA")]
        public void COMM_ATTACH_MANAGER()
        {
            // Later runs reuse the stored form, so its state carries over between calls.
            if(milania.psm_vars.frmWA == null)
            {
                milania.psm_vars.frmWA = new milania.FrmRefWork();
            }

            psm_vars.frmWA.TopMost = true;
            psm_vars.frmWA.StartPosition = FormStartPosition.CenterScreen;
            // Show is modeless, so drawing work can continue while the window stays on top.
            psm_vars.frmWA.Show();
        }      
    }
}
