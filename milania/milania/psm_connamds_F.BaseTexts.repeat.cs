/*
 * Gives a drawing-editing command class its shared helpers and two text-checking commands.
 * Constructing the class loads stamp and settings data into the shared psm_Global.psm_Vars state.
 * The helpers read model space and the block, layer and text-style tables of a Database. They also
 * let the user pick entities, snap line ends onto circles and place leader labels for pits along a
 * route. The PSM_TXT_DIF and PSM_TXT_OTM commands repeatedly pick number texts through getText,
 * compare elevations and depth, and rewrite or recolor the checked text through SetText. Both
 * commands loop until a pick is cancelled or fails.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Geometry;

using System.Drawing;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.EditorInput;


using obmevel.psm_knl;
using obmevel.psm_knl.psm_Kernel;

namespace milania
{
    // Конфигурация комманд 3-е и более коллекции   
    public partial class psm_connamds_F
    {

        string oldPath = null;
        /// <summary>
        /// Runs from every constructor call, so each new instance reloads the global stamps and
        /// settings. The stamp load is outside the try and its exceptions leave the constructor. A
        /// failure in either settings load is swallowed, and anything not yet assigned keeps its
        /// previous value.
        /// </summary>
        public void app_init() 
        {

            psm_Global.psm_Vars.oSHT = psm_function_system.sys_load_oShtamps();

            try
            {
                psm_Global.psm_Vars.psmSettings = psm_function_system.sys_Load_Settings();
                psm_Global.psm_Vars.psmSettingsLocal = psm_function_system.sys_Load_SettingsLocal();
            }
            catch { }
        }
                
        
        /// <summary>
        /// dels is emptied at the start of acad_comm_text_dbl_delete. sqrs is never cleared there,
        /// so grid cells from earlier calls on the same instance stay in the set.
        /// </summary>
        List<ObjectId> dels = new List<ObjectId>();
        HashSet<Point2d> sqrs = new HashSet<Point2d>();
        /// <summary>
        /// Accepts every route whose AXE.ID is not "0", including an empty ID.
        /// </summary>
        static Predicate<psm_Kernel.Trassa> bh = delegate(psm_Kernel.Trassa p)
        {
            if (p.AXE.ID == "0")
                return false;
            else
                return true;
        };
        /// <summary>
        /// Stricter than bh: the ID must be neither empty nor "0".
        /// </summary>
        static Predicate<psm_Kernel.Trassa> bi = delegate(psm_Kernel.Trassa p)
        {
            if (p.AXE.ID != "" && p.AXE.ID != "0")
                return true;
            else
                return false;
        };
        public psm_connamds_F()
        {
            app_init();
        }
        /// <summary>
        /// Walks model space of the working database and keeps only entities matching CLASSNAME.
        /// "BLOCK" collects block references and "HATCH" collects hatches. Any other value yields
        /// an empty list. The returned entities were opened read-only inside a transaction that
        /// ends before the method returns.
        /// </summary>
        public List<Entity> get_elems(string CLASSNAME)
        { 
            List<Entity> es = new List<Entity>();
            Document doc = Autodesk.AutoCAD.ApplicationServices.
            Core.Application.DocumentManager.MdiActiveDocument;
            // Get the current database
            Database db = HostApplicationServices.WorkingDatabase;
            // Start a transaction
            using (Transaction acTrans = db.TransactionManager.StartTransaction())
            {
                BlockTableRecord btr = (BlockTableRecord)acTrans.GetObject(SymbolUtilityServices.
                GetBlockModelSpaceId(db),
                OpenMode.ForRead);
                foreach (ObjectId id in btr)
                {
                    Entity e = (Entity)acTrans.GetObject(id, OpenMode.ForRead);
                    // The continue and the break both just move to the next entity, so the two
                    // cases filter in the same way.
                    switch (CLASSNAME)
                    {
                        case "BLOCK":

                            if (!(e is BlockReference)) continue;
                            es.Add((e as BlockReference));
                            break;
                        case "HATCH":
                            if (e is Hatch)
                            {
                                es.Add((e as Hatch));   
                            }
                            break;
                    }
                }
                acTrans.Commit();
            }
            return es;

        }

        /// <summary>
        /// Builds a gradient of count colours running blue, cyan, green, yellow, red across a
        /// 0..1024 scale. The step is the integer 1024/(count-1). For example, count=5 gives step
        /// 256, so i=0,256,512,768,1024 gives (0,0,255), (0,255,255), (0,255,0), (255,255,0) and
        /// (255,0,0). count must be at least 2, because 1 divides by zero before the try.
        /// </summary>
        public System.Drawing.Color[] ColorLine(int count)
        {
            
            int startV = 1024;
            
            // Integer division can leave more steps than slots. For example, count=100 gives step
            // 10 and 103 values of i. The index error on slot 100 is then swallowed by the catch
            // and the filled array is returned. With count above 1025 the step is 0, and the loop
            // fills every slot with blue until that same exception ends it.
            int it = startV / (count - 1);

            int x = 0;
            Color[] res = new Color[count];
            try
            {
                for (int i = 0; i <= startV; i = i + it)
                {
                    if (i >= 0 && i <= 255)
                    {                        
                        res[x] = Color.FromArgb(0, i, 255);                        
                    }
                    if (i >= 256 && i <= 511)
                    {
                        res[x] = Color.FromArgb(0, 255, 511 - i);
                    }
                    if (i >= 512 && i <= 767)
                    {
                        res[x] = Color.FromArgb(i - 512, 255, 0);
                    }
                    // At i=1024, v becomes -1 and is clamped to 0, so the last colour is pure red.
                    if (i >= 768 && i <= 1024)
                    {
                        int v = 1024 - i - 1;
                        if (v < 0)
                            v = 0;
                        res[x] = Color.FromArgb(255, v, 0);
                    }
                    x++;
                }
            }
            catch
            {
                
            }
            
            return res;
        }
        /// <summary>
        /// Collects every TEXT entity and reports their count. It then buckets each text position
        /// into 10-unit grid cells stored in sqrs.
        /// </summary>
        public void acad_comm_text_dbl_delete()
        {
            List<Entity> ts = new List<Entity>(); 
             milevo.acad_Func.get_Ents_criteria_type("TEXT", ref ts);
             MessageBox.Show("Найдено текстов: " + ts.Count + " шт.");
             dels.Clear();
             Point2d pn;


             if (ts.Count == 0) return;
             Point2d pbase = new Point2d((ts[0] as DBText).Position.X,
                (ts[0] as DBText).Position.Y);

            foreach (Entity e in ts)
            {
                DBText te =  (e as DBText);
                // The casts truncate toward zero. For example, (123.4, 57.9) becomes cell (12,5),
                // and any X between -9.9 and 9.9 falls in cell 0.
                pn = new Point2d((int)(te.Position.X / 10.0), (int)(te.Position.Y / 10.0));
                sqrs.Add(pn);
            }

            foreach (Point2d p in sqrs)
            {
            }
            
        }
        /// <summary>
        /// The user picks one entity, and the method returns every entity with the same DXF class
        /// name on the same layer. It returns null when the pick fails, which differs from an empty
        /// list.
        /// </summary>
        public List<Entity> get_user_ents(string msg)
        {
            Entity e = null;
            bool res = false;
            milevo.acad_Func.get_ent(msg, out res, out e);
            if (!res)
                return null;
            List<Entity> es = new List<Entity>();
            string lay = e.Layer;
            milevo.acad_Func.get_Ents_criteria_type_layer(e.GetRXClass().DxfName, lay, ref es);
            return es;
        }
        /// <summary>
        /// / IsShod(L1,L2,CIR)- если они обе ориентированы на ирксность в сторону одной и той же точки нак., то 
        /// соединяем объеты в одну вершину на кр-ть
        /// </summary>
        /// <param name="L1"></param>
        /// <param name="L2"></param>
        /// <param name="cir"></param>
        /// <returns></returns>
        public bool IsShod(Line L1,Line L2,Circle cir)
        {
            // The four endpoint pairs are tested in order: start-start, start-end, end-start,
            // end-end. Only the first pair found inside the enlarged circle is moved.
            Point3d p11 = L1.StartPoint;
            Point3d p12 = L1.EndPoint;

            Point3d p21 = L2.StartPoint;
            Point3d p22 = L2.EndPoint;

            // The target drops the circle centre's Z, so snapped ends land at elevation 0.
            Point3d cpnt = new Point3d(cir.Center.X, cir.Center.Y,0);
            int procent=2;
           

            // SetPoint_Line_ByID gets true for a start point and false for an end point.
            if (PntInRound(p11, cir, procent) && PntInRound(p21, cir, procent))
            {
                milevo.acad_Func.SetPoint_Line_ByID(L1.ObjectId, cpnt, true);
                milevo.acad_Func.SetPoint_Line_ByID(L2.ObjectId, cpnt, true);
                return true;
            }
            if (PntInRound(p11, cir, procent) && PntInRound(p22, cir, procent))
            {
                milevo.acad_Func.SetPoint_Line_ByID(L1.ObjectId, cpnt, true);
                milevo.acad_Func.SetPoint_Line_ByID(L2.ObjectId, cpnt, false);
                return true;
            }
            if (PntInRound(p12, cir, procent) && PntInRound(p21, cir, procent))
            {
                milevo.acad_Func.SetPoint_Line_ByID(L1.ObjectId, cpnt, false);
                milevo.acad_Func.SetPoint_Line_ByID(L2.ObjectId, cpnt, true);
                return true;
            }
            if (PntInRound(p12, cir, procent) && PntInRound(p22, cir, procent))
            {
                milevo.acad_Func.SetPoint_Line_ByID(L1.ObjectId, cpnt, false);
                milevo.acad_Func.SetPoint_Line_ByID(L2.ObjectId, cpnt, false);
                return true;
            }
            return false;
        }
        public bool PntInRound(Point3d pnt2d, 
            Circle cir
            ,int procentPlus)
        {
            // The radius grows by procentPlus percent. For example, radius 10 with 2 gives 10.2.
            // The product is computed in double, so there is no integer truncation.
            double R = cir.Radius + cir.Radius * procentPlus / 100;
            // The test is strict less-than on 3D distance, so a point's Z counts toward the
            // distance.
            return cir.Center.DistanceTo(pnt2d) < R;
        }
        /// <summary>
        /// Reads a radius and centre from a circle, arc or ellipse, using the major radius for an
        /// ellipse. For any other entity, r and pnt keep the values the caller passed in.
        /// </summary>
        public void getDataLine2(Entity ent, ref double r, ref Point3d pnt)
        {
            if (ent is Circle)
            {
                r = (ent as Circle).Radius;
                pnt = (ent as Circle).Center;
            }

            if (ent is Ellipse)
            {
                r = (ent as Ellipse).MajorRadius;
                pnt = (ent as Ellipse).Center;
            }
            if (ent is Arc)
            {
                r = (ent as Arc).Radius;
                pnt = (ent as Arc).Center;
            }
        }
        public bool acadnet_block_getbyName(string bName, Database db, 
         ref ObjectId id, string Att)
        {
            bool res = false;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                BlockTable bt = (BlockTable)
                    tr.GetObject(db.BlockTableId, OpenMode.ForRead);
                // The searched name is the prefix followed by the block name. For example, Att
                // "A_" and bName "X" look up "A_X". When no such block exists, id is left
                // unchanged.
                string xedname= Att+bName;
                if (bt.Has(xedname))
                {
                    res = true;
                    id = bt[xedname];
                }
                tr.Commit();
            }
            return res;
        }
        /// <summary>
        /// Erases, in one pass, every block definition that has no references and is not a layout.
        /// Model and paper space are therefore kept.
        /// </summary>
        public void acadnet_block_clear(Database db)
        {
            
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                BlockTable bt = (BlockTable)
                    tr.GetObject(db.BlockTableId, OpenMode.ForWrite);
                foreach (ObjectId id in bt)
                {
                    BlockTableRecord btr = tr.GetObject(id, OpenMode.ForWrite) as BlockTableRecord;
                    if (btr.GetBlockReferenceIds(false, false).Count == 0 && !btr.IsLayout)
                    {                      
                        btr.Erase();
                    }
                }
                // Save the new object to the database
                tr.Commit();
            }

        }

        /// <summary>
        /// / Fill HashSet по слоям в whereDB
        /// </summary>
        /// <param name="db"></param>
        /// <param name="NewNames"></param>
        public void Fill_ListLayer(Database db,ref HashSet<string> NewNames)
        {
            // Adds the name of every layer in db to the caller's set. Names already in the set
            // stay, and duplicates collapse. The table is opened for write although nothing is
            // changed.
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                LayerTable lt = (LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForWrite);
                foreach (ObjectId id in lt)
                {
                    LayerTableRecord ltr = tr.GetObject(id, OpenMode.ForWrite) as LayerTableRecord;
                    NewNames.Add(ltr.Name);
                }
                tr.Commit();
            }

        }
        /// <summary>
        /// / Заполняем слои недостоющими из набора
        /// </summary>
        /// <param name="db">в какой БД дорисовывать , если  этих слоев там нет</param>
        /// <param name="NewNames"></param>
        public void Add_ListLayer(Database db, HashSet<string> NewNames)
        {
            // Creates a layer that has only its name set for each name missing from db. Existing
            // layers are left untouched, and an empty set changes nothing.
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                LayerTable lt = (LayerTable)
                   tr.GetObject(db.LayerTableId, OpenMode.ForWrite);
                foreach (string s in NewNames)
                {
                    // Has compares names within this transaction, so a name already present is
                    // skipped rather than added twice.
                    if (!lt.Has(s))
                    {
                        LayerTableRecord ltr = new LayerTableRecord();
                        ltr.Name = s;
                        if (!lt.IsWriteEnabled) lt.UpgradeOpen();
                        // Append our new LTR to the LT
                        lt.Add(ltr);
                        tr.AddNewlyCreatedDBObject(ltr, true);
                    }

                }
                tr.Commit();
            }
        }
       
        /// <summary>
        /// Appends a clone of every text style in db to tss. Existing list entries are kept. It
        /// shows one message box per style and then one box listing all of tss.
        /// </summary>
        public void acadnet_getList_TT(Database db,ref List<TextStyleTableRecord> tss)
        {
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                TextStyleTable tt = (TextStyleTable)tr.GetObject(db.TextStyleTableId, OpenMode.ForRead);
                foreach (ObjectId id in tt)
                {
                    TextStyleTableRecord tsr = tr.GetObject(id, OpenMode.ForRead) as TextStyleTableRecord;
                    {
                        // A style read from this same table always satisfies Has, so every
                        // style is cloned into the list.
                        if (tt.Has(tsr.Name))
                        {
                            MessageBox.Show("tsr.Name = " + tsr.Name);
                            // The clone is taken so the list holds records separate from the
                            // transaction that is committed below.
                            tss.Add((TextStyleTableRecord)tsr.Clone());
                        }
                    }
                }
                tr.Commit();
            }
            {
                string rr = "";
                foreach (TextStyleTableRecord tt in tss)
                {
                    rr += tt.Name + '\n';
                }
                // The list shown includes any entries tss held before the call, not only this
                // database's styles.
                MessageBox.Show("текстовые стили" + rr);
            }

        }
        /// <summary>
        /// / Если стили есть то все норм!
        /// </summary>
        /// <param name="db"></param>
        /// <param name="tss"></param>
        public void Add_ListTT(Database db,HashSet<TextStyleTableRecord> tss)
        {
            // Appends each given record object itself, not a copy, to db's text-style table and
            // registers it with the transaction. Records with a blank name are skipped. So is any
            // name already in the table, including one added earlier in this same loop, which
            // makes a later duplicate name in the set skip.
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                TextStyleTable tt = (TextStyleTable)
                    tr.GetObject(db.TextStyleTableId, OpenMode.ForWrite);
                foreach (TextStyleTableRecord tsr in tss)
                {
                    if (tsr.Name.Trim() != "" && !tt.Has(tsr.Name))
                    {
                        if (!tt.IsWriteEnabled) tt.UpgradeOpen();
                        tt.Add(tsr);
                        tr.AddNewlyCreatedDBObject(tsr, true);
                    }
                }
                tr.Commit();
            }
        }
        string ref_files = "";//блоки которые надо прикрепить источники
        /// <summary>
        /// / Находим те блоки которые не атрибуты
        /// </summary>
        /// <param name="ids"></param>
        /// <param name="Sourcedb"></param>
        public void GET_BLOCK_IDS(ref ObjectIdCollection ids, Database Sourcedb)
        {
            // Appends to ids the definition of every named block that is not a layout. This leaves
            // out anonymous blocks and the model and paper space records. Existing entries in the
            // collection are kept.
            using (Transaction tr =Sourcedb.TransactionManager.StartTransaction())
            {
                BlockTable btAtt = (BlockTable)
                    tr.GetObject(Sourcedb.BlockTableId, OpenMode.ForRead, false);

                foreach (ObjectId id in btAtt)
                {
                    BlockTableRecord btr =
                       (BlockTableRecord)tr.GetObject(id, OpenMode.ForRead, false);
                    if (!btr.IsAnonymous && !btr.IsLayout)
                    {
                        ids.Add(id);
                    }
                    btr.Dispose();
                }
                tr.Commit();
            }
        }
       
        /// <summary>
        /// Does nothing unless pov is non-null, reports IsCotlovan, and has an entity found by its
        /// AXE.ID handle. The leader runs from that entity's centre to a point offset by (+30,+20).
        /// Its three lines are suff, "котлован" and a size string whose Hpodval has its comma
        /// turned into a dot. For example, 1,5 becomes "2.0х1.5x2.0(ДxГхШ)".
        /// </summary>
        public static void DraML_kotlovan(ObjPoverh pov, Document doc,string suff,string StName)
        {
             if( pov!=null && pov.IsCotlovan())
                  {
                     Entity ent=null;
                     milevo.acad_Func.get_obj_ByHandle(pov.AXE.ID,doc,ref ent);
                     if (ent != null)
                     {

                         Point3d p1 = milevo.acad_Func.get_ent_center(ent);
                         Point3d p2 = new Point3d(p1.X + 30, p1.Y + 20, 0);
                         MLeader res = null;
                         string R = suff + '\n' + "котлован" + '\n'
                             +"2.0х"+pov.Hpodval.ToString().Replace(",",".")+"x2.0(ДxГхШ)";
                         milevo.acad_Func.acadnet_add_MLeader(R, p1, p2, ref res, doc.Database,
                         StName,
                                    null);
                         if (res != null)
                         {
                             milevo.acad_Func.add_Ent(res);
                         }
                     }
                   }

         }
       
        /// <summary>
        /// Needs an active document, a non-null route, and both pits from GetMaxAndMinKotlovan. It
        /// writes a plain text at the route entity's centre and places a leader with the computed
        /// length there. It then labels the base pit "Рабочий" and the other pit "Приемный", all in
        /// the "psm_500" leader style.
        /// </summary>
        public static void KOLTLOVAN_INFO_TOPLAN(Trassa t)
        {
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null)
                return;
               if (t != null)
                {
                    ObjPoverh otpr = null;
                    ObjPoverh otprBASE = null;
                    if (t.GetMaxAndMinKotlovan(ref otpr, ref otprBASE))
                    {
                        Entity ent = null; ;
                        milevo.acad_Func.get_obj_ByHandle(t.AXE.ID, doc, ref ent);
                            if (ent != null)
                            {
                                
                                 Point3d p1 = milevo.acad_Func.get_ent_center(ent);
                                 Point3d p2 = new Point3d(p1.X + 30, p1.Y + 20, 0);
                                 MLeader res = null;
                                 double p2x = otpr.ProfPos.x;
                                 double p22x = otpr.ProfPos.GetBase().x;
                                         // Takes the midpoint of the pit's ProfPos.x and its base
                                         // x, divides it by t.ms.x, then subtracts t.DXgnb1. For
                                         // example, 100 and 140 give 120, which divided by 2 gives
                                         // 60, and minus 10 gives 50, shown as "Методом ГНБ - 50
                                         // м".
                                         double aa = (p2x + (p22x - p2x) / 2) / t.ms.x;
                                         double bb = aa - t.DXgnb1;
                                         string R = "Методом ГНБ - " + Math.Round(bb,1).ToString().Replace(",",".") + " м";
                                         // The text and the leader both start at p1, so the route
                                         // length appears twice at the same spot.
                                         DBText txt = new DBText();
                                         txt.Position = p1;
                                         txt.TextString = t.SolutionName + "\t" + Math.Round(bb, 1).ToString().Replace(",", ".") + " м";
                                         milevo.acad_Func.add_Ent(txt);

                                         string StName = "psm_500";
                                 milevo.acad_Func.acadnet_add_MLeader(R, p1, p2, ref res, doc.Database,
                                 StName,                                        
                                            null);
                                 if (res != null)
                                 {
                                     milevo.acad_Func.add_Ent(res);
                                 }
                                
                                 DraML_kotlovan(otprBASE, doc,"Рабочий",StName);
                                 DraML_kotlovan(otpr, doc, "Приемный", StName);
                            }                                                       
                    }
                }
        }

        /// <summary>
        /// The picked text's integer is a 1-based index into n.connts, so text "3" reads connts[2].
        /// A pick that is not a DBText leaves NumEl at 0, and the index 0-1=-1 throws. That
        /// exception, an index past the end, or Cancel in the confirmation box all return null.
        /// </summary>
        public obmevel.psm_knl.psm_Kernel.piket GetConnect(
            psm_data_panshet.Net_Node n      
            ,Autodesk.AutoCAD.Geometry.Point3d pos)
        {
            bool res = false;
            Autodesk.AutoCAD.DatabaseServices.Entity ee = null; 
                   milevo.acad_Func.get_ent("Укажите номер подключения", 
                       out res, out ee);
                   if (!res)
                       return null;
                   int NumEl = 0;
                   if ((ee as Autodesk.AutoCAD.DatabaseServices.DBText) != null)
                       if (!int.TryParse((ee as Autodesk.AutoCAD.DatabaseServices.DBText).TextString.Trim(), out NumEl))
                           return null;
                try 
                {
                    // The picket is built before the user confirms, from the chosen connection's
                    // h1.H and sec.x. The confirmation box shows h1.H.
                    obmevel.psm_knl.psm_Kernel.piket p = new obmevel.psm_knl.psm_Kernel.piket(pos.X,
                        pos.Y,
                        new obmevel.psm_knl.psm_Kernel.descrH(n.connts[NumEl - 1].h1.H,
                            ""),
                        new obmevel.psm_knl.psm_Kernel.descrH(n.connts[NumEl - 1].sec.x,
                            ""), null, null,"");
                                  
                   
                    string msg = "Принять отметку подключения "+NumEl+"?"+'\n'+
                        n.connts[NumEl-1].h1.H.ToString();
                    if (MessageBox.Show(msg, "ПС Профиль", MessageBoxButtons.OKCancel) ==
                        DialogResult.OK)                           
                        return p;
                        else
                        return null;
                }
                 catch
                {
                    return null;
                }
            
        }

        /// <summary>
        /// Returns true only when the global PrTrasses is set, is a psm_Kernel.Trasses and holds at
        /// least one route. Any exception during the check, such as a different type giving a null
        /// cast, yields false.
        /// </summary>
        public bool CONTROL_TRASSA(bool ShowErrMsg)
        {
            try
            {
                bool res =
                     psm_Global.psm_Vars.PrTrasses != null;
                if (res)
                    res = (psm_Global.psm_Vars.PrTrasses as psm_Kernel.Trasses).Count > 0;
                               
                if (ShowErrMsg && !res)
                    MessageBox.Show("Ошибка 8: Проектируемые трассы не загружены в ПС Профиль");
              return res;
            }
            catch
            {
                return false;
            }
        }


        /// <summary>
        /// Collects the trailing digit run and converts it. For example, "ab12" gives 12, and
        /// "Kp-045" gives 45 with the leading zero dropped. An empty string gives -1. A run too
        /// long for Int32 makes Convert.ToInt32 throw.
        /// </summary>
        public int GetNumRight(string txt)
        {
            string res ="";
            // The loop examines every character down to index 0. An all-digit
            // string, or one whose last character is not a digit, returns -1.
            for (int i = txt.Length-1; i >= 0; i--)
            {
                int cur=0;
                if ( int.TryParse(txt[i].ToString(),out cur))
                {
                    res = cur.ToString() + res;
                }else
                    return res == "" ? -1 : Convert.ToInt32(res);
            }
        return -1;
        }

        /// <summary>
        /// Returns the text up to and including its last non-digit, dropping the trailing digits.
        /// For example, "ab12" gives "ab", "a1b2" gives "a1b", and an empty string gives "".
        /// </summary>
        public string GetSubStrBeforeNumRight(string txt)
        {
              int cur = 0;
            // Index 0 is tested too; a string made entirely of digits comes back
            // whole.
            for (int i = txt.Length - 1; i >= 0; i--)
            {
                if (!int.TryParse(txt[i].ToString(), out cur))
                {
                    return txt.Substring(0,i+1);
                }
            }
        return txt;
        }

        #region    Функции действия с текстом
        
      /// <summary>
      /// Each round reads ground elevation, then network elevation, then a depth text. If ground
      /// minus network, rounded to 2 places, differs from the depth, the depth text is rewritten.
      /// For example, 152.40 - 150.15 = 2.25 replaces "2,30" with "2,25". A match recolours the
      /// depth text to colour index 3 instead.
      /// </summary>
      [CommandMethod("PSM_TXT_DIF")]
      public void PSM_RAZ_TXT()
      {
            while (true)
            {
                double otmNext = 0; double otmReze = 0; double numInpText = 0;
                Entity ent = null;
                if (!getText("Укажите отметку земли", ref otmNext, out ent))
                    return;
                if (!getText("Укажите отметку сети", ref otmReze, out ent))
                    return;
                if (!getText("Укажите текст глубины", ref numInpText, out ent))
                    return;
                if (!(ent is DBText))
                {
                    return;
                }
                // Rounding removes floating-point noise such as 2.2500000000000142 before the
                // exact equality test.
                double xx = Math.Round(otmNext - otmReze,2);
                if (xx != numInpText)
                {
                    // The value is printed in the current culture, and any dot becomes a comma.
                    SetText(ent as DBText, Math.Round(otmNext - otmReze, 2)
                        .ToString().Replace(".",",") );
                }
                else
                {
                    SetText(ent as DBText, "", 3);
                }
            }
      }   

      /// <summary>
      /// Reads depth, network elevation and ground elevation in that order. Here ent is the network
      /// elevation text and is the one changed. For example, ground 152.40 with depth 2.30 against
      /// network 150.15 gives a difference of 2.25, which does not match. The network text then
      /// becomes 152.40 - 2.30 = "150,10" with its colour kept. A match recolours it to 3.
      /// </summary>
      [CommandMethod("PSM_TXT_OTM")]
      public void PSM_TXT_OTM()
      {
          while (true)
          {
              double otmNext = 0; double otmReze = 0; double numInpText = 0;
              Entity ent = null;
              Entity ent1 = null;
              if (!getText("Укажите текст глубины", ref numInpText, out ent1))
                  return;
              if (!getText("Укажите отметку сети", ref otmReze, out ent))
                  return;
              if (!getText("Укажите отметку земли", ref otmNext, out ent1))
                  return;
              
              if (!(ent is DBText))
              {
                  return;
              }
              double xx = Math.Round(otmNext - otmReze, 2);
              if (xx != numInpText)
              {
                  // The "##0.00" format always keeps two decimals and at least one integer digit,
                  // so 0.5 becomes "0,50".
                  SetText(ent as DBText, string.Format("{0:##0.00}",
                      Math.Round(otmNext - numInpText, 2))
                      .Replace(".", ","),-2);
              }
              else
              {                 
                  SetText(ent as DBText, "", 3);
              }
          }
      }

      /// <summary>
      /// Replaces the text with a modified clone, so the edited text gets a new ObjectId. An empty
      /// s keeps the original string, and color -2 keeps the original colour. The clone is added
      /// before the original is deleted. Any exception is swallowed.
      /// </summary>
      public void SetText(DBText txt, string s, int color=-2)
        {
            try
            {
                DBText txtClone = (DBText)txt.Clone();

                if (txtClone != null)
                {
                    if (s != "")
                        txtClone.TextString = s;
                    if (color!=-2)
                            txtClone.ColorIndex = color;
                    milevo.acad_Func.add_Ent(txtClone);
                    milevo.acad_Func.delete_EntById(txt.ObjectId);

                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Returns false if the pick fails or the entity is not a DBText. ent is still set in that
        /// case. On success, v receives the parsed number, and a text that will not parse sets v to
        /// 0 and returns false.
        /// </summary>
        public bool getText(string msg, ref double v, out Entity ent)
        {
            bool res = false;
            milevo.acad_Func.get_ent(msg, out res, out ent);
            if (!res)
                return false;
            string sep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            if (ent as DBText==null)
                return false;
            // Upper-casing lets a lower-case "лот." marker match too.
            string s = (ent as DBText).TextString.ToUpper();
            string x = "_";
            // Without the marker, the text before the first '(' is used, so "150,15(пр)" gives
            // "150,15". With the marker, only the part after the last dot is kept, so "ЛОТ.150,15"
            // gives "150,15". Such texts must use a comma as the decimal mark.
            if (s.IndexOf("ЛОТ.")==-1)
            { 
                x = s.Split('(')[0].Replace(",",sep);
                    }else
                try
                {
                    string[] ss=s.Split('.');
                  // The comma becomes the current culture's decimal separator so that
                  // double.TryParse reads "150,15" correctly in any culture.
                  x = ss[ss.Length-1].Trim().Replace(",", sep);
                }
                catch
                {
                    return false;
                }
            return double.TryParse(x.Trim(), out v);
         }
        

        #endregion

    }
}
