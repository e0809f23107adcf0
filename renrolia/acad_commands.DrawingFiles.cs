/*
 * Moves drawing content between the Civil structure model, the active drawing and DWG files on
 * disk, as a set of AutoCAD commands plus the selection and file helpers they share. The Civil
 * commands read structures through get_colodecs and either build blocks from matching DWG files
 * found by name tokens, or draw marker circles whose layer names carry the network and structure
 * names. The drawing commands pick sample entities, collect similar ones and place copies at text
 * positions or at an offset point. The file commands open DWG files without showing them, change
 * them inside a transaction, then save under numbered names and dispose the Database. Folder roots
 * come from psm_folders, and the numbering counters live only inside each command.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using obmevel.psm_knl;
using Autodesk.AutoCAD.Runtime;
using System;
using System.Windows.Forms;
using System.IO;
using Autodesk.Civil.DatabaseServices;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;



namespace renrolia
{
    partial class acad_commands
    {
       
         /// <summary>
         /// For each Civil structure, finds two DWG files by name tokens, builds a block from the
         /// second file's lines based on a marker circle in the first, inserts a reference at the
         /// structure and finally shows a report.
         /// </summary>
         [CommandMethod("PSM_CIVIL_COL")]
        public void COMM_MAKE_COLODEC()
        {
            // tixt_error collects structure names that cannot be parsed, tixt_error_ak collects
            // block names that were not placed, RXcount counts references created and count_true
            // counts structures with at least one file found.
            string tixt_error = "";
            string tixt_error_ak = "";
            int RXcount = 0;
            int count_true = 0;
            List<Entity> colodecs_block = new List<Entity>();

             List<Structure> colodecs=get_colodecs();
             
            foreach(Structure str in colodecs)
            {
                bool test=true;
                string num = "";
                string group = "";
                string dwgKGP ="";
                string dwgPLAN="";
                string dwgAK="";
             
                try
                {
                    // The name is split on '-', upper-cased and stripped of spaces; "k12 - 5"
                    // gives num "K12" and group "5", which the next two lines pad to "005". A name
                    // with no '-' makes index [1] throw, and the catch records it as a bad name.
                    num = str.Name.Split('-')[0].ToUpper().Replace(" ", "");
                    group = str.Name.Split('-')[1].ToUpper().Replace(" ", "");
                    if (group.Length == 1) group = "00" + group;
                    if (group.Length == 2) group = "0" + group;
                    dwgKGP = "КЖ";
                    dwgPLAN = "ПЛАН"; 
                    dwgAK = "ВК";
                }
                catch
                {
                    test = false;
                    tixt_error = tixt_error + str.Name + "; ";
                }
                // The block name comes from number and padded group; it names the new block
                // definition and is the entry written to the not-placed list.
                string fullname = SET_STD_NANE_BOCK_COLDEC(num, group);
                if (test)
                {
                    string[] parms_dir_1 = { num, group, dwgAK };
                    string[] parms_dir_2 = { num, group,dwgKGP, dwgPLAN };
                    // find_file searches the chamber root for a file matching number, group and
                    // the AK token, and the КЖ subfolder for one matching number, group, КЖ and
                    // plan tokens; an empty string means no match.
                    string dirName_1 = find_file(psm_folders.KAMERY + "\\", parms_dir_1, false, null);
                    string dirName_2 = find_file(psm_folders.KAMERY + "\\КЖ\\", parms_dir_2, false, null);
                    if (dirName_1 != "" || dirName_2 != "") count_true++;
                    // When only one of the two files was found, its name is added to the
                    // not-placed list only if its path contains the AK token.
                    if (dirName_1 == "" || dirName_2 == "")
                        {
                            
                            
                            if (dirName_1 != "") if (dirName_1.IndexOf(dwgAK) != -1) tixt_error_ak = tixt_error_ak + fullname + ";  ";
                            if (dirName_2 != "") if (dirName_2.IndexOf(dwgAK) != -1) tixt_error_ak = tixt_error_ak + fullname + ";  ";
                        }
                    // Both files are required: the first supplies the insertion circle and the
                    // second supplies the geometry.
                    if (dirName_1 != "" && dirName_2 != "")
                        {
                            List<Entity> cacles = new List<Entity>();
                            // Entities from the first file are filtered by IKP_CNT and PSM_CIR;
                            // only the first one is used, and it is cast to Circle, so it must be
                            // a circle.
                            read_db(dirName_1, IKP_CNT, PSM_CIR, ref cacles);
                            List<Entity> lines = new List<Entity>();
                            read_db(dirName_2, "*", PSM_LIN, ref lines);
                            if(lines==null ||cacles==null) continue;
                            if (lines.Count > 0 && cacles.Count > 0)
                            {
                                // The circle centre becomes the block base point; with a centre at
                                // (120, 45) every line is shifted by (-120, -45), so that point
                                // lands at the block origin.
                                double deltaX = ((Circle)cacles[0]).Center.X;
                                double deltaY = ((Circle)cacles[0]).Center.Y;
                                
                                // создаем прототип блока
                                ObjectId objNewId = new ObjectId();
                                // The block definition is created first and its id comes back in
                                // objNewId; if creation fails, nothing is inserted and RXcount is
                                // not raised.
                                if (acadnet_Blocks_AddByName_(fullname, ref objNewId, false))                                {
                                    for (int i = 0; i < lines.Count; i++)
                                    {
                                        Vector3d vect = new Vector3d(-deltaX, -deltaY,0);
                                        Matrix3d transform = Matrix3d.Displacement(vect);
                                        lines[i].TransformBy(transform);
                                    }
                                    Document pDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                                    Database pDb = pDoc.Database;


                                    // The shifted lines go into the definition named fullname in
                                    // the active drawing before any reference to it is created.
                                    acadnet_add_entity_to_DataBase(pDoc, pDb, fullname, lines);
                                    // References are only collected here; they are added to the
                                    // drawing in one call after the loop.
                                    BlockReference blrf = acadnet_Create_BlockReference(objNewId, str.Position, 0.001);
                                    colodecs_block.Add(blrf);
                                    RXcount++;
                                    }
                                
                            }
                            else
                            {
                                // Both files exist but one yielded no lines or no circles, so the
                                // block is reported as not placed.
                                tixt_error_ak = tixt_error_ak + fullname + ";  "; 
                                }
                        }
                }
                
                 }
            acad_Func.add_Ents(colodecs_block);
            string fineshTEXT = "нет ошибок";

            // The report's error section keeps its default text unless some block was not placed;
            // bad names are shown in a separate message before the report.
            if (tixt_error_ak != "") 
            {
                fineshTEXT = "Что-то пошло не так!!! Не были расставлены колодцы: " + '\n' + tixt_error_ak;
                }

            if (tixt_error != "") 
            {
                MessageBox.Show("плохие имена колодцев: "+'\n' + tixt_error);
                
                }
            
                
            MessageBox.Show("   ОТЧЁТ от "+DateTime.Now.ToString() + '\n' +
                "1) Расставлены колодцы из файлов:  " + RXcount.ToString() + " шт." + '\n' +
                "2) На плане Civil всего колодцев:  " + colodecs.Count.ToString() + " шт." + '\n' +
                "3) Найденых файлов с меткой *ВК*.dwg:  " + count_true + " шт." + '\n' +
                "4) Ошибки: " + '\n' +
                fineshTEXT + '\n' +
                "Возможные причины ошибок: " + '\n' +
                "- Нет специальной окружности точки вставки колоца в файле осей;" + '\n' +
                "- В файле КЖ нет ни одной стенки колодца;" + '\n' +
                "- Не найдены нужные файлы dwg, имена  которых не удовлетворяют правилам." + '\n' +
                "Справка!!! Файлы именуются в формате: KXX - 000 - ВК [КЖ] [План]" + '\n' +
                "Команда расстановки колодцев в плане  PSM_CIVIL_COL" + '\n' +
                "Отчет сформирован программой автоматически." + '\n' +
                "ООО FenvoVo, г Москва, И.И. Иванов тел. +7 (900) 000-00-00" + '\n'
                ,"CyleLia - ПС Профиль (версия для AutoCAD Civil)");
         }
        /// <summary>
        /// Repeats until a pick fails: each picked non-empty text gets a full copy of the pipe
        /// diagram, moved so the diagram's cnt point lands on the text position.
        /// </summary>
        [CommandMethod("PSM_CIVIL_TRS")]
        public void COMM_MAKE_SHEMA()
        {
            // GET_PIPES supplies the pipe lines in list and the reference point cnt; the command
            // stops if either is missing.
            DataDraw data_pipes=GET_PIPES();
            if(data_pipes==null)return;
            if(data_pipes.list==null)return;

            while (true)
            {
                bool flag_fined;
                Entity ent_sel;
                ObjectId id = acad_Func.get_ent("Укажите текст", out flag_fined, out ent_sel);
                if (!flag_fined) return;
                if (ent_sel is DBText)
                {
                    string txt = ((DBText)ent_sel).TextString;
                    if (txt != "")
                    {
                        Point3d pnt = ((DBText)ent_sel).Position;
                        List<Entity> lines_p = new List<Entity>();
                        foreach (MYLINE ln in data_pipes.list)
                        {
                            double sx = ln.ln.StartPoint.X;
                            double sy = ln.ln.StartPoint.Y;
                            double ex = ln.ln.EndPoint.X;
                            double ey = ln.ln.EndPoint.Y;
                            // With cnt at (0, 0) and the text at (50, 20), a line from (1, 2) to
                            // (3, 4) is copied to (51, 22) to (53, 24); Z is always set to 0.
                            double deltax = pnt.X - data_pipes.cnt.X;
                            double deltay = pnt.Y - data_pipes.cnt.Y;
                            // The clone keeps the source line's other properties, so only its end
                            // points are replaced.
                            Line nLine = (Line)((RXObject)ln.ln).Clone();
                            nLine.StartPoint = new Point3d(sx + deltax, sy + deltay, 0);
                            nLine.EndPoint = new Point3d(ex + deltax, ey + deltay, 0);
                            // Pipes whose sloy equals the picked text get colour index 1, which is
                            // red, in the copy.
                            if (ln.sloy == txt) nLine.ColorIndex = 1;
                            lines_p.Add(nLine);

                        }
                        acad_Func.add_Ents(lines_p);  
                        }
                }
            }
        }

         
        /// <summary>
        /// Walks model space of the active drawing and returns every non-erased entity whose DXF
        /// class name matches objTypeName case-insensitively ("INSERT", "TEXT"), and, when SLOY is
        /// not null, whose layer equals SLOY exactly. It returns null when there is no active
        /// document or database.
        /// </summary>
        public List<Entity> psm_select(string objTypeName,string SLOY)
        {
            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            
            if (acDoc == null) return null;
            Database acCurDb = acDoc.TryGetDatabase();
            if (acCurDb == null) return null;
            List<Entity> EntsFound = new List<Entity>();
            
            using (DocumentLock acLckDoc = acDoc.LockDocument())
            {
                using (Transaction pTrans = acCurDb.TransactionManager.StartTransaction())
                {
                     BlockTable acBlkTbl = (BlockTable)pTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead);
                     BlockTableRecord acBlkTblRec = (BlockTableRecord)pTrans.GetObject(acBlkTbl[BlockTableRecord.ModelSpace], OpenMode.ForWrite);

                     BlockTableRecordEnumerator enumerator = acBlkTblRec.GetEnumerator();
                     while (enumerator.MoveNext())
                     {
                         Entity ent = pTrans.GetObject(enumerator.Current, OpenMode.ForRead) as Entity;
                         // Make sure it's not erased
                         if (!ent.IsErased)
                         {
                             // The type test uses the DXF name, not the .NET type, so "TEXT"
                             // matches single-line text only and not MText.
                             if (ent.GetRXClass().DxfName.ToUpper() == objTypeName.ToUpper()) 
                             {
                                 if(SLOY!=null)
                                 { 
                                     if(ent.Layer==SLOY)
                                         EntsFound.Add(ent);
                                 }else
                                 {
                                     EntsFound.Add(ent);
                                 }
                             }
                         }
                     }
                     pTrans.Commit();
                 }
            }
            if (EntsFound != null)
            {
                return EntsFound;
            }
            else return null;
         }



        /// <summary>
        /// Returns the text of the nearest DBText closer than dopusk to pnt, with its spaces
        /// removed, and writes that text's position to pikX and pikY. Texts containing a comma are
        /// skipped. With dopusk 5 and texts at distances 3 and 4, the one at 3 wins. If none
        /// qualify, the result is "" and pikX and pikY are left unchanged.
        /// </summary>
        public string find_Skva(double dopusk, List<Entity> Nums, Point3d pnt,ref double pikX,ref double pikY)
        {
            double min = double.MaxValue;
            string minstr = "";
            // The foreach casts each element to DBText, so Nums must hold only DBText objects.
            foreach (DBText el in Nums)
            {
                if( el.TextString.IndexOf(",")==-1)                
                {
                Point3d pntText = el.Position;
                    double diff = Math.Sqrt((pntText.X - pnt.X) * (pntText.X - pnt.X) + (pntText.Y - pnt.Y) * (pntText.Y - pnt.Y));
                    if (diff < dopusk)
                    {
                        if (diff < min)
                        {
                            min = diff;
                            minstr = el.TextString.Replace(" ","");
                            pikX = pntText.X;
                            pikY = pntText.Y;
                        }
                    }
                }
            }
            return minstr;
        }

        /// <summary>
        /// Explodes the block reference into temporary objects and reads two labelled values from
        /// its texts. A text on layer "_psm_skava_ustie" that contains key_otm gives the number
        /// stored in mun; a text on layer "_psm_skva_num" that contains key_mun gives the string
        /// stored in otm. Returns as soon as both are present, otherwise null.
        /// </summary>
        public static MY_SKV acadnet_get_info(BlockReference blkref,string key_otm,string key_mun)
        {
            string otm = "";
            double mun = 0;
            DBObjectCollection dbObjCol = new DBObjectCollection();
            blkref.Explode(dbObjCol);
            key_otm = key_otm.ToUpper();
            key_mun = key_mun.ToUpper();
                foreach (Entity obj in dbObjCol)
                {
                    if (obj is DBText)
                        {
                            string tx = (obj as DBText).TextString;
                            if (tx != null)
                            {
                                tx = tx.ToUpper();
                                // Key matching is case-insensitive because both sides are
                                // upper-cased, but the layer names must match exactly.
                                if (tx.IndexOf(key_otm)>=0&&obj.Layer== "_psm_skava_ustie")
                                {
                                    
                                    string snum = tx;
                                    try
                                    {
                                        snum = snum.Split(new string[] { key_otm }, StringSplitOptions.RemoveEmptyEntries)[1];
                                        snum = snum.Replace(" ","").Replace("М","").Replace("M","");
                                        mun= Convert.ToDouble(snum);
                                    }
                                    catch(System.Exception e)
                                    {
                                        MessageBox.Show(e.Message);}
                                }
                                if (tx.IndexOf(key_mun) >= 0 && obj.Layer=="_psm_skva_num")
                                {
                                   
                                    string snum = tx;
                                    try
                                    {
                                        snum=snum.Split(new string[] {key_mun}, StringSplitOptions.RemoveEmptyEntries)[1].Trim();
                                        otm = snum;
                                    }
                                    catch { }
                                }
                                // A parsed value of 0 counts as not found, so a block whose number
                                // is zero never yields a result.
                                if(mun!=0&&otm!="")return new MY_SKV(otm, blkref, mun);
                            }
                        }
                }
            
           
            return null;
        }

        /// <summary>
        /// The picked block's layer selects all block references on that layer, and every text on
        /// "_PSM_SKVA" is matched to them by name. Text "12" matches block "_PSM_SKVA_12", and a
        /// copy of that block is placed at the text position.
        /// </summary>
        [CommandMethod("PSM_CIVIL_SKVA_PLAN")]
        public void GET_SKVA_PLAN()
        {

            Entity SKVA;
            bool flag_fined;
            acad_Func.get_ent("Укажите любой блок скважитны", out flag_fined, out SKVA);
            if (!flag_fined || SKVA == null) return;
            List<Entity> Skvas = psm_select("INSERT",SKVA.Layer);
            List<Entity> Nums = psm_select("TEXT", "_PSM_SKVA");
            if(Nums==null)return;
            List<Entity> figurs = new List<Entity>();
            // Shows the counts of blocks and texts found before any copy is made.
            MessageBox.Show("skva = "+Skvas.Count+'\n'+"txt = "+Nums.Count);
            foreach (Entity skvagina in Nums)            {
                Point3d textPos=((skvagina as DBText).Position);
                string nomer = (skvagina as DBText).TextString;
                foreach (Entity ss in Skvas)
                {
                    BlockReference ssb=(ss as BlockReference);
                    // Every block whose name matches a text gets its own copy, so duplicate names
                    // give several copies at one text.
                    if (ssb.Name.Replace("_PSM_SKVA_","").Trim() == nomer.Trim())
                       {
                           object obj = ((RXObject)ss).Clone();
                           if (obj != null)
                           {
                               (obj as BlockReference).Position = textPos;
                               figurs.Add(obj as Entity);
                           }
                       }
                }

            }
            acad_Func.add_Ents(figurs);
            

        }

        /// <summary>
        /// Prompts for one entity, passes it to get_Ents_criteriaByTypeOrColor with flags true,
        /// false, and returns the filled list, or null when the pick fails.
        /// </summary>
        public List<Entity> comm_get_ents_ByLayer(string msg)
        {
            Entity ENTITY=null;
            bool fl = false ;
            acad_Func.get_ent(msg, out fl, out ENTITY);
            if (!fl) return null;
            List<Entity> lstShell = new List<Entity>();
            acad_Func.get_Ents_criteriaByTypeOrColor(ENTITY,ref lstShell,true,false);
            return lstShell;
        }

        /// <summary>
        /// Same as comm_get_ents_ByLayer, but passes the flags false, true to the shared criteria
        /// helper.
        /// </summary>
        public List<Entity> comm_get_ents_ByTypeAndColor(string msg)
        {
            Entity ENTITY = null;
            bool fl = false;
            acad_Func.get_ent(msg, out fl, out ENTITY);
            if (!fl) return null;
            List<Entity> lstShell = new List<Entity>();
            acad_Func.get_Ents_criteriaByTypeOrColor(ENTITY, ref lstShell, false,true);
            return lstShell;
        }
       

        /// <summary>
        /// Builds a rectangle from the extents of r through MakeLine and returns the text of the
        /// first entity whose lower-left extents corner InRect accepts, or "" if there is none.
        /// Each match is cast to DBText, so nums should hold only texts.
        /// </summary>
        public string findNum(Entity r, List<Entity> nums)
        {
            
            Extents3d min = r.GeometricExtents;
             psm_Kernel.piket pItreig = MakeLine(new psm_Kernel.piket(min.MinPoint.X, min.MinPoint.Y, null, null, null, null, ""),
                 new psm_Kernel.piket(min.MaxPoint.X, min.MaxPoint.Y, null, null, null, null, ""));

            
            foreach (Entity ent in nums)
            { 
                Extents3d max = ent.GeometricExtents;
                psm_Kernel.piket pikCentreCircle = new psm_Kernel.piket(max.MinPoint.X, max.MinPoint.Y, null, null, null, null, "");
                    if (pItreig.InRect(pikCentreCircle))
                    {
                        return (ent as DBText).TextString;
                    }
            }
            return "";
        }
        /// <summary>
        /// Opens every file ending in "000.dwg" under the fixed source folder, including
        /// subfolders, and turns off the layer "G-____-____-NPLT". Each file is saved into
        /// FOR_PRINT as ЛИСТ_000.dwg, ЛИСТ_001.dwg and so on in the AC1014 format, and the report
        /// shows the counts.
        /// </summary>
        [CommandMethod("PSM_FILSE_HIDE_SLOY")]
        public void COMM_FILES_MONOCHROME()
        {

            string sourceD = psm_folders.SHEETS + "\\VALNOTEC-0317_50_НВ_01_КАМЕРА ВК-100";
            string finishD = psm_folders.SHEETS + "\\FOR_PRINT";
            if(!Directory.Exists(finishD))Directory.CreateDirectory(finishD);
            int count_good = 0;
            int count_bad = 0;
            // GetFiles throws if the source folder does not exist, which ends the command before
            // any file is processed.
            string[] files = System.IO.Directory.GetFiles(sourceD, "*000.dwg", System.IO.SearchOption.AllDirectories);



            foreach (string fl in files)
            {
                Database db = OpenDB(fl);
                if (db != null)
                {
                    try
                    {
                        string layMonohrom = "G-____-____-NPLT";

                        acadnet_Layer_SetVisible_ByName(layMonohrom, false,db);

                    }
                    catch { count_bad++; }


                if (Directory.Exists(finishD))
                {
                    // The name uses the running count of saved files; the third one saved becomes
                    // ЛИСТ_002.dwg.
                    string finishFile = finishD + "\\ЛИСТ_" + string.Format("{0:000}", (count_good)) + ".dwg";
                    db.SaveAs(finishFile, DwgVersion.AC1014);
                    count_good++;
                }
                    db.Dispose();
                }
                else
                {
                    count_bad++;
                }
            }
                
            MessageBox.Show("обработано " + count_good.ToString() + " файлов" + '\n' + "Число ошибок: " + count_bad.ToString());
        }

        /// <summary>
        /// Sets IsOff to the opposite of vis on the named layer of db; if the layer is absent,
        /// nothing changes and the transaction still commits.
        /// </summary>
        public void acadnet_Layer_SetVisible_ByName(string LName, bool vis, Database db)
        {
            using (Transaction pTrans = db.TransactionManager.StartTransaction())
            {
                
                LayerTable pLayerTable = (LayerTable)pTrans.GetObject(db.LayerTableId, OpenMode.ForWrite);
                if (pLayerTable.Has(LName))
                {
                    
                    DBObject pDBObject = pTrans.GetObject(pLayerTable[LName], OpenMode.ForRead);
                        // Обычное преобразование имени слоя в объект LayerTableRecord
                        // чья аббревиатура (в доке)"ltrec"
                        LayerTableRecord pLayerTableRecord = (LayerTableRecord)pTrans.GetObject(
                            pDBObject.Id, OpenMode.ForRead);
                        // The record is opened for read and then upgraded, since IsOff can only be
                        // set on a record open for write.
                        pLayerTableRecord.UpgradeOpen();
                        pLayerTableRecord.IsOff = !vis;
                }
                pTrans.Commit();
            }
            return;
        }

// чтение из файла без вывода на экран
        public Database OpenDB(string dwgFile)
        {
            // The arguments false, true create an empty database that is not tied to a document.
            // CloseInput(true) loads the whole file into memory and releases it. On success the
            // caller owns the Database and must dispose it; on failure it is disposed here and
            // null is returned.
            Database db = new Database(false, true);
            try
            {
                db.ReadDwgFile(dwgFile, FileShare.Read, false, null);
                db.CloseInput(true);
                return db;
            }
            catch
            {
                db.Dispose();
                return null;
            }
        }

        /// <summary>
        /// For each picked frame, reloads the template LIST_BUFFER.dwg, shifts all of its
        /// model-space block references by the offset from the frame's lower-left corner to the
        /// picked point, and saves it into a folder named after the frame's layer.
        /// </summary>
        [CommandMethod("PSM_OBJECTS_TO_FILE")]
        public void COMM_TO_FILE()
        {
            // выбрать рамки на слое 00-RAMKTEXT
            List<Entity> lstShell = comm_get_ents_ByLayer("Укажите рамку");
            if (lstShell == null) return;
            // выбрать текст с номером листа в слое 00-ШТАМП_PSM
            List<Entity> lstNums = comm_get_ents_ByLayer("Укажите текст с номером листа");
            if (lstNums == null) return;


            Point3d pnt = new Point3d(0, 0, 0);
            if (!acad_Func.get_pnt("Укажите точку куда следует пермещать блок", ref pnt)) return;
            int count_good = 1;
            foreach (Entity r in lstShell)
            {
                
                Extents3d min = r.GeometricExtents;

                
                // With the picked point at (0, 0) and the frame's minimum at (3500, 1200), the
                // move is (-3500, -1200).
                double moveX = pnt.X - min.MinPoint.X;
                double moveY = pnt.Y - min.MinPoint.Y;

                //из какого файла читать
                string num = findNum(r, lstNums);

                string foldDwgFile = psm_folders.WORK + "\\" + r.Layer;
                
                if (!Directory.Exists(foldDwgFile)) Directory.CreateDirectory(foldDwgFile);
                
                     if (Directory.Exists(foldDwgFile))
                    {
                        // The template is read fresh for every frame, so each saved sheet starts
                        // from the same content; a read error stops the whole command.
                        string sourceFile = psm_folders.WORK + "\\_участки\\LIST_BUFFER.dwg";
                        
                        Database acCurDb = new Database(false, true);
                        try
                        {
                            acCurDb.ReadDwgFile(sourceFile, FileShare.Read, false, null);
                            acCurDb.CloseInput(true);
                        }
                        catch (System.Exception e)
                        {
                            MessageBox.Show("Ошибка чтения из файла " + sourceFile + e.Message);
                           acCurDb.Dispose();
                            return;
                        }
                        using (Transaction tr = acCurDb.TransactionManager.StartTransaction())
                        {
                            // move all refers
                            BlockTable bt = (BlockTable)tr.GetObject(acCurDb.BlockTableId,OpenMode.ForRead);
                            BlockTableRecord btr = (BlockTableRecord)tr.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite, false, true);
                            
                            BlockTableRecordEnumerator etbtr = btr.GetEnumerator();
                            etbtr.Reset();
                            while (etbtr.MoveNext())
                            {
                                DBObject ent = tr.GetObject(etbtr.Current, OpenMode.ForRead);
                                if (ent is BlockReference)
                                {
                                    ObjectId id = etbtr.Current;
                                    acad_Func.move_ent_id(id, moveX, moveY, 0.0, acCurDb);
                                }
                            }
                            tr.Commit();
                        }
                    
                    // сохранить
                   string finishFile = foldDwgFile + '\\' + "ЛИСТ_" + string.Format("{0:000}", (num != "" ? num : "_" + string.Format("{0:000}", count_good))) + ".dwg";
                    acCurDb.SaveAs(finishFile, DwgVersion.AC1027);
                        //счетчик
                        
                        count_good++;
                        // закрыть открытый файл
                        acCurDb.Dispose();
                    }
                }
        }

        /// <summary>
        /// For each picked circle, finds a well label near its centre through findSkvaName and the
        /// block "_PSM_SKVA_" plus that label. It then writes the block through GenerDWGFile into a
        /// folder and file derived from the circle's layer name.
        /// </summary>
        [CommandMethod("PSM_COL_SKVA_TO_FILE")]
        public void GET_SKVA_TOFILE()
        {
            //кружки со слоями!
            List<Entity> lstShell = comm_get_ents_ByTypeAndColor("Укажите окружность");
            //текст со слоями
            List<Entity> lstNums = comm_get_ents_ByLayer("Укажите текст");
            //скважины
            List<Entity> lstSkv = comm_get_ents_ByLayer("Укажите скважину");
            // Only the circle list is checked for null; the text and well lists are passed on as
            // returned.
            if (lstShell == null) return;



            foreach (Entity r in lstShell)
            {
                string skvNum ="";
                Circle rr = (Circle)r;
              
                Point2d pnt = Pnt3dToPnt2d(rr.Center);
                findSkvaName(lstNums, pnt,ref skvNum);
                
                if (skvNum != "")
                {
                    BlockReference Skv = findBlockSkva("_PSM_SKVA_" + skvNum.Trim(), ref lstSkv);
                    
                        // The layer name must contain '@': "Net1@K12 - 5" gives the subfolder Net1
                        // and a file name built from NormTxt("K12 - 5", '-'). This is the same '@'
                        // join used by PSM_CIVIL_COL_TO_ACAD.
                        string[] p =r.Layer.Split('@');
                        string foldDwgFile=psm_folders.WORK + @"\SKVA\"+p[0]+'\\';
                        
                       
                      
                       GenerDWGFile(foldDwgFile, "PSM_SKVA_" + NormTxt(p[1], '-')+".DWG", ref Skv);
                       
                }

            }

        }

        /// <summary>
        /// Draws a radius-1 circle at each Civil structure, on the layer returned by
        /// acadnet_Add_laeyer for "network@name", so later commands can recover both names from the
        /// layer.
        /// </summary>
        [CommandMethod("PSM_CIVIL_COL_TO_ACAD")]
        public void COMM_CIVIL_COL_TO_ACAD()
        {
            List<Structure> colodecs = get_colodecs();
            if (colodecs == null) return;
            foreach (Structure str in colodecs)
            {
                Circle cir = new Circle();
                cir.Center = str.Position;
                cir.Radius = 1;
                cir.Layer = acadnet_Add_laeyer(str.NetworkName+'@'+str.Name);
                acad_Func.add_Ent(cir);
            }
        }
            
    }
}
