using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;


[assembly: Autodesk.AutoCAD.Runtime.CommandClass(typeof(psm_ribbon.acad_cmd))]
namespace psm_ribbon
{
    //Команды работы с cистемой меню AutoCAD 
    public class acad_cmd
    {
        /// <summary>
        /// Создать вкладку для подключения панели 
        /// </summary>
        [CommandMethod("PSM_RIBBON")]
        public void comm_add_ribbon_panel()
        {
            // Safe to run repeatedly, because ADD_PANEL returns without changes once the panel
            // exists.
            psm_ribb.ADD_PANEL();
        }
    }
}
