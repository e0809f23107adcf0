/*
 * Provides an AutoCAD command that loads route data from a fixed drawing path into the static
 * ProjModel.Trasses list, filters routes by communication type, and shows a message with the data
 * of one named well and the pipes connected to it. load opens the drawing as a side database,
 * reads the PSM_TRASSES dictionary, resolves each entry's handle to an entity, and converts each
 * polyline into a chain of piket points. Routes are added to the list only after their xdata
 * loads, and their xrecord data is then read. Get_Connects walks the pipes of the given routes and
 * collects each match into a psmNodeData, so load must run before any query against Trasses.
 */
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Kernel;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.ApplicationServices;

[assembly: Autodesk.AutoCAD.Runtime.CommandClass(typeof(milania.panel_commands))]
namespace milania
{
    public class panel_commands
    {
        /// <summary>
        /// The assembly-level CommandClass attribute above registers this class, so AutoCAD exposes
        /// this method under the command name given here.
        /// </summary>
        [CommandMethod("PSM_TRS_TEST_LOAD")]
        public void test_load()
        {
            ProjModel.load(@"C:\WORK\file.dwg");
            // load leaves Trasses non-null even when it fails, so FindAll here does not meet a
            // null list.
            List<obmevel.psm_knl.psm_Kernel.Trassa> trasses = ProjModel.Trasses.FindAll(t => t.TypeComm == "Дождевая канализация");
            string name = "K1.3";
            var dat = ProjModel.Get_Connects(name, trasses);
            // A null dataCol means no visible well matched the name, and the command then ends
            // silently.
            if (dat.dataCol == null) return;
            string msg = "Данные узла: \r\n" + "Ном. колодца = " + dat.dataCol.Col_Number +
                        "\r\n" + "Д кол. = " + dat.dataCol.cDia + "\r\n\r\nПодключения к узлу:\r\n";
            foreach (var conn in dat.connects)
            {
                // Pipes without prFut data report "0" instead of dereferencing null.
                string Df = conn.pipe.prFut != null ? conn.pipe.prFut.DF : "0";
                msg += "Д нар. = " + conn.pipe.Dia_project + "\r\n" + "Д вн. = " + conn.pipe.innerDia + "\r\n" + "Отм. = " + conn.otmetka.H.ToString()
                    + "\r\n" + "Тип отм. = " + conn.otmetka.type + "\r\n" + "Материал = " + conn.pipe.Mater + "\r\n" + "Д Фут. = " + Df + "\r\n\r\n";
            }
            MessageBox.Show(msg);
        }
    }

    /// <summary>
    /// Pairs a pipe with the height descriptor of its end that touches the well.
    /// </summary>
    public class ConnectInfo
    {
        public Communic pipe;
        public descrH otmetka;

        public ConnectInfo(Communic _pipe, descrH otm)
        {
            pipe = _pipe;
            otmetka = otm;
        }
    }

    /// <summary>
    /// Only the Point2d constructor sets pos; Get_Connects uses the parameterless one, so pos keeps
    /// its default value there.
    /// </summary>
    public class psmNodeData
    {
        public Point2d pos;
        public DataColdec dataCol;
        public List<ConnectInfo> connects;

        public psmNodeData()
        {
            this.connects = new List<ConnectInfo>();
        }

        public psmNodeData(Point2d p)
        {
            this.pos = p;
            this.connects = new List<ConnectInfo>();
        }
    }

    public static class ProjModel
    {
        public static List<Trassa> Trasses;

        /// <summary>
        /// Matching trims both well numbers. A pipe whose left well matches adds itself at its H1
        /// height, plus its previous pipe when one exists. A pipe with no next pipe is also checked
        /// against its right well, at the base height. When several pipes match, connects
        /// accumulates all of them across routes, and dataCol holds the last matched well.
        /// </summary>
        public static psmNodeData Get_Connects(string NameCol, List<Trassa> trss)
        {
            psmNodeData res = new psmNodeData();
            foreach (Trassa tr in trss)
            {
                // Routes of that one communication type get the first height label; all other
                // routes get the second.
                string typeLevel = tr.TypeComm == "Теплосеть" ? "о.тр." : "н.тр.";
                foreach (Communic trb in tr.Trubs)
                {
                    if (trb.IsColVis(false))
                    {
                        if (trb.dtColLeft.Col_Number.Trim() == NameCol.Trim())
                        {
                            res.dataCol = trb.dtColLeft;
                            res.connects.Add(new ConnectInfo(trb, new descrH(trb.AXE.H1.H, typeLevel)));
                            Communic meekTr = trb.GetPrevTrb();
                            if (meekTr != null)
                                res.connects.Add(new ConnectInfo(meekTr, new descrH(meekTr.AXE.H1.H, typeLevel)));
                        }
                    }
                    if (trb.GetNextTrb() == null && trb.IsColVis(true))
                        if (trb.dtColRight.Col_Number.Trim() == NameCol.Trim())
                        {
                            res.dataCol = trb.dtColRight;
                            res.connects.Add(new ConnectInfo(trb, new descrH(trb.AXE.GetBase().H1.H, typeLevel)));
                        }
                }
            }
            return res;
        }

        public static void load(string DwgFileName)
        {
            try
            {
                // Opens a side database with no default drawing and no document; the file is
                // opened for read with sharing allowed.
                Database acdb = new Database(false, true);
                acdb.ReadDwgFile(DwgFileName, FileOpenMode.OpenForReadAndAllShare, false, null);

                List<string> ids_pr_trs;
                List<Entity> ents = new List<Entity>();
                ids_pr_trs = get_Ids_PrTrs(acdb, ref ents);
                ProjModel.Trasses = new List<Trassa>();
                foreach (Entity et in ents)
                {
                    piket axe = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(et as Polyline);
                    if (axe != null)
                    {
                        Trassa tr = new Trassa(0, 0, axe);
                        tr.SolutionName = et.Layer;
                        tr.PublicSolutionName = et.Layer;

                        // Only routes whose xdata loads are kept, and their project xrecord data
                        // is read before they are added.
                        if (dwg_loader.acadnet_Trassa_GetXdata(ref tr, et, acdb))
                        {
                            dwg_loader.acadnet_Project_XRec_Load(ref tr, ref acdb);
                            ProjModel.Trasses.Add(tr);
                        }
                    }
                }
            }
            catch (System.Exception e)
            {
                MessageBox.Show(e.Message);
                if (ProjModel.Trasses == null)
                    ProjModel.Trasses = new List<Trassa>();
            }
        }

        /// <summary>
        /// Each dictionary key is the text PSM_TRS_AXE followed by an entity handle. The prefix is
        /// stripped and the remaining handle resolved, and only entities that resolve are appended,
        /// so ents and the returned handle list stay in step.
        /// </summary>
        static List<string> get_Ids_PrTrs(Database db, ref List<Entity> ents)
        {
            string gdic_name_pr_trs = "PSM_TRASSES";
            List<string> res = new List<string>();

            using (Transaction acTrans = db.TransactionManager.StartTransaction())
            {
                DBDictionary NOD = (DBDictionary)acTrans.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead, false);

                if (NOD.Contains(gdic_name_pr_trs))
                {
                    DBDictionary gdic = (DBDictionary)acTrans.GetObject(NOD.GetAt(gdic_name_pr_trs), OpenMode.ForRead);
                    foreach (DBDictionaryEntry e in gdic)
                    {
                        string handleStr = e.Key.Replace("PSM_TRS_AXE", "");
                        Entity en = null;
                        milevo.acad_Func.get_obj_ByHandle(handleStr, db, ref en);
                        if (en != null)
                        {
                            ents.Add(en);
                            res.Add(handleStr);
                        }
                    }
                }
                // Nothing is modified, and committing simply closes the read transaction.
                acTrans.Commit();
            }
            return res;
        }

        /// <summary>
        /// The first vertex creates the head piket and later vertices are appended through Add in
        /// vertex order; the head's ID is set to the polyline handle.
        /// </summary>
        static piket acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(Polyline npl)
        {
            piket res = null;

            int n = npl.NumberOfVertices;

            for (int j = 0; j < n; j++)
            {
                Point2d pnt = npl.GetPoint2dAt(j);
                if (j == 0)
                {
                    res = new piket(pnt.X, pnt.Y);
                }
                else
                {
                    res.Add(new piket(pnt.X, pnt.Y));
                }
            }
            res.ID = npl.Handle.ToString();
            return res;
        }
    }
   
}
