/*********************************************************************
* Команды Autocad
*********************************************************************/
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using renrolia;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace renrolia
{
    partial class acad_commands
    {
        /// <summary>
        /// Создает список труб сети в чертежа. Вместе с командой добавляет линии вместо труб.
        /// </summary>
        public List<Autodesk.Civil.DatabaseServices.Pipe> get_pipes(bool createline = false)
        {
            // Each pipe object found in model space is collected here in the order model space
            // enumerates it, and the list is returned after the transaction commits.
            List<Autodesk.Civil.DatabaseServices.Pipe> pipes = new List<Autodesk.Civil.DatabaseServices.Pipe>();
            var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            var db = HostApplicationServices.WorkingDatabase;
            // The transaction is always committed, including on the read-only pass where
            // createline is false.
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                // Only model space is searched, so pipes nested inside block definitions or in
                // paper-space layouts are not collected.
                BlockTableRecord btr = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);

                foreach (var objId in btr)
                {
                    // Every object in a block table record is an entity, so the cast holds. The
                    // type test on the next line then picks out Civil pipes.
                    var ent = (Entity)tr.GetObject(objId, OpenMode.ForRead);
                    if (ent is Autodesk.Civil.DatabaseServices.Pipe)
                    {
                        pipes.Add(ent as Autodesk.Civil.DatabaseServices.Pipe);
                        // When createline is true, each pipe also gets a line with color index 70
                        // running from its start point to its end point. The line is handed to
                        // acad_Func.add_Ent rather than appended in this transaction.
                        if (createline)
                        {
                            // The pipe's 3D start and end points are used as they are, so the line
                            // keeps the pipe's elevations.
                            var lin = new Autodesk.AutoCAD.DatabaseServices.Line((ent as Autodesk.Civil.DatabaseServices.Pipe).StartPoint, (ent as Autodesk.Civil.DatabaseServices.Pipe).EndPoint);
                            lin.ColorIndex = 70;
                            acad_Func.add_Ent(lin);
                        }
                    }

                }

                tr.Commit();
            }
            // An empty list comes back when model space holds no pipes.
            return pipes;
        }

        /// <summary>
        /// Поиск файла по критериям  crit[]
        /// При этом  file_back содержит поисковые фразы которые должны отсеять файлы
        /// </summary>
        /// <param name="root"></param>
        /// <param name="crit"></param>
        /// <param name="NotsubStr"></param>
        /// <param name="msg"></param>
        /// <returns></returns>
        public string find_file(string root, string[] crit, bool msg, string[] NotsubStr = null)
        {
            // Only files directly in root are listed; subfolders are not searched. An empty string
            // is returned when nothing matches.
            string[] files = Directory.GetFiles(root);

            foreach (string file in files)
            {
                // Matching works on the bare file name, upper-cased with all spaces removed. For
                // example, "к - 5.dwg" becomes "К-5.DWG". Exclusion phrases and criteria are
                // compared against this form, so they must be upper case without spaces to match.
                string file_back = Path.GetFileName(file).ToUpper().Replace(" ", "");
                // Проверим файл на исключительные вхождения
                bool file_bk_ok = true;
                // Any exclusion phrase found anywhere in the normalized name rejects the file. The
                // phrases "КЖ" and "КР" passed by COMM_MAKE_COLODEC_3D, for instance, drop every
                // file whose name contains them.
                if (NotsubStr != null)
                {
                    foreach (string should in NotsubStr)
                    {
                        if (file_back.IndexOf(should) != -1) { file_bk_ok = false; break; }
                    }
                }
                //Если файл пройдет тест на фразы исключения то продолжим поиск
                if (file_bk_ok)
                {
                    // Removing ".DWG" only shortens the name when it occurs in it, so this passes
                    // only names containing ".DWG".
                    if (file_back.ToUpper().Replace(".DWG", "").Length < file_back.Length)
                    {
                        int search = 0;
                        // A dash marks a "type-number" name. The part after the first dash is
                        // normalized so that its leading number has three digits.
                        if (file_back.Replace("-", "").Length < file_back.Length)
                        {
                            string[] file_s = file_back.Split('-');
                            // A "ВК" marker is removed from the number part before its digits are
                            // counted.
                            file_s[1] = file_s[1].Replace("ВК", "");
                            // Only the leading digits are counted. A part with no leading digits,
                            // or with three or more, keeps its form.
                            int digits = file_s[1].TakeWhile(char.IsDigit).Count();
                            if (digits == 1) file_s[1] = "00" + file_s[1];
                            if (digits == 2) file_s[1] = "0" + file_s[1];
                            // Only the first two dash-separated parts are kept. Tracing "К-5.DWG":
                            // the parts are "К" and "5.DWG", one leading digit gives "005.DWG",
                            // and the rebuilt name is "К-005.DWG".
                            file_back = file_s[0] + "-" + file_s[1];
                        }
                        // Each criterion found as a substring adds one to search, and the file is
                        // returned once every criterion has matched. With crit {"К","005"}, the
                        // name "К-005.DWG" matches both and is returned. An empty crit array never
                        // reaches the count check, so no file is returned.
                        foreach (string search_str in crit)
                        {
                            if (file_back.IndexOf(search_str) != -1) search++;
                            // The first file in directory order that satisfies all criteria wins,
                            // and later files are not examined.
                            if (search == crit.Length)
                            {
                                return file;

                            }
                        }

                    }

                }
            }
            // Callers test this empty string to detect that no file was found.
            return "";
        }
        /// <summary>
        /// Инструмент создает новый блок на базе переданного имени.
        /// </summary>
        public static bool acadnet_Blocks_AddByName_(string bName, ref ObjectId id, bool filer)
        {
            // Two modes are selected by filer. With filer true, an existing block whose name
            // contains bName is searched for and nothing is created. With filer false, bName is
            // looked up exactly and created if absent. In both modes id receives the found or
            // created block's ObjectId.
            bool ret = false;
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            // Without an active document the method returns false and leaves id unchanged.
            if (doc == null) return false;

            var db = doc.Database;

            // The block table may be opened for write, so the document is locked for the whole
            // transaction.
            using (var l = doc.LockDocument())
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                // The new record is only added to the block table in the create branch. In every
                // other path it is never added to the database.
                BlockTableRecord btr = new BlockTableRecord();
                btr.Name = bName;

                BlockTable bt = tr.GetObject(db.BlockTableId, OpenMode.ForWrite) as BlockTable;

                // A null or blank name skips all work. The method then returns false and leaves id
                // untouched, though the transaction still commits.
                if (bName != null)
                {
                    if (bName.Trim() != "")
                    {
                        try
                        {
                            // In search mode the first block record whose name contains bName as a
                            // substring is taken. For example, searching "_ИКП_А_005_3D" also
                            // matches "X_ИКП_А_005_3D_2".
                            if (filer)
                            {
                                foreach (ObjectId objId in bt)
                                {
                                    var bRecord = tr.GetObject(objId, OpenMode.ForRead);
                                    if (bRecord != null)
                                    {
                                        // Every record in the block table is checked, including
                                        // model space and paper space records, and only the name
                                        // is compared.
                                        if ((bRecord as BlockTableRecord).Name.IndexOf(bName) != -1)
                                        {
                                            id = objId;
                                            ret = true;
                                            break;
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // In create mode the name must match exactly. A new definition
                                // starts empty; its graphics are added later by
                                // acadnet_add_entity_to_DataBase.
                                if (!bt.Has(bName))
                                {
                                    id = bt.Add(btr);
                                    tr.AddNewlyCreatedDBObject(btr, true);
                                    ret = true;
                                }
                                else  //иначе блок существует, то мы возвращаем его objectID 
                                {
                                    // An existing block of this name counts as success, so callers
                                    // cannot tell a reused block from a newly created one.
                                    id = bt[bName];
                                    ret = true;
                                }
                            }

                        }
                        catch
                        {
                            // Any exception inside the lookup or creation reports failure. For
                            // example, the table rejects an invalid block name when the record is
                            // added.
                            ret = false;
                        }
                    }
                }
                // The commit runs even after a caught exception, so changes made before the
                // failure are kept.
                tr.Commit();
            }
            return ret;
        }
        /// <summary>
        /// Инструмент добавляет массив сущностей в таблицу БД чертежа.
        /// </summary>
        public void acadnet_add_entity_to_DataBase(Document doc, Database db, string BlockName, List<Entity> ents)
        {
            // The entities are appended into the named block definition, not into model space. The
            // document is locked because the block record is opened for write.
            using (DocumentLock l = doc.LockDocument())
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {

                try
                {
                    // блок из которого будем получать записи для копирования примитивов
                    BlockTable bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForWrite);

                    // The indexer requires BlockName to exist in the block table. A missing name
                    // throws, the empty catch swallows it, and nothing is appended.
                    BlockTableRecord btr = (BlockTableRecord)tr.GetObject(bt[BlockName], OpenMode.ForWrite, false);


                    // Each entity is appended as a new object, so it must not already belong to a
                    // database. Entities read from another drawing or cloned fit this rule.
                    foreach (Entity ent in ents)
                    {
                        btr.AppendEntity(ent);
                        tr.AddNewlyCreatedDBObject(ent, true);
                    }
                }
                catch { }
                // The commit follows the catch, so if appending fails partway, the entities
                // appended before the failure remain in the block.
                tr.Commit();


            }
        }
        /// <summary>
        /// определим по логике имя типового блока колодца по имени колодца в чертеже.
        /// </summary>
        public string SET_STD_NANE_BOCK_COLDEC(string c1, string c2)
        {
            // The standard block name is built from the type and the padded number. For example,
            // ("А", "005") gives "_ИКП_А_005". COMM_MAKE_COLODEC_3D appends "_3D" to this name.
            return "_ИКП_" + c1 + "_" + c2;
        }
        /// <summary>
        /// Создает дубликаты типовых блоков колодцев по нумерации колодцев в чертеже.
        /// </summary>
        [CommandMethod("PSM_CIVIL_COL_TYPE")]
        public void COMM_MAKE_COLODEC_TYPE()
        {
            // Structures are expected to be named "type-number", for example "А-5" or "К1-12".
            List<Autodesk.Civil.DatabaseServices.Structure> cols = get_colodecs();
            string c1 = "";
            string c2 = "";
            // Создадим блоки для типовых колодцев
            foreach (Autodesk.Civil.DatabaseServices.Structure col in cols)
            {
                // Будем брать номер и тип колодца из имени А-ХХ, А-ХХХ
                if (col.Name.IndexOf('-') == -1) continue;
                // Only the text before the first dash and the text after it are used, each
                // upper-cased and with spaces removed. Text after a second dash is ignored.
                c1 = col.Name.Split('-')[0].ToUpper().Replace(" ", "");
                // A name without a dash is skipped above.
                c2 = col.Name.Split('-')[1].ToUpper().Replace(" ", "");
                // The number is left-padded with zeros to three characters: "5" becomes "005" and
                // "12" becomes "012". Longer values are kept as they are, so "К1-12" yields
                // "_ИКП_К1_012".
                if (c2.Length == 1) c2 = "00" + c2;
                if (c2.Length == 2) c2 = "0" + c2;
                ObjectId id = new ObjectId();

                string blockname = SET_STD_NANE_BOCK_COLDEC(c1, c2);
                // Each block is created empty, or reused if it already exists, and the result is
                // not checked. Running the command again therefore adds no duplicate definitions.
                if (!acadnet_Blocks_AddByName_(blockname, ref id, false)) { }
            }
        }
        /// <summary>
        /// Создает список графических сущностей с фильтрацией по имени слоя, по обьекту.
        /// </summary>
        /// <param name="db">База DB</param>
        /// <param name="SpecSloy">Фильтр по слою(для окружностей)</param>
        /// <param name="TypeObj">Тип обьекта для создания списка</param>
        /// <param name="NameBlk">Фильтр для блоков по имени</param>
        /// <param name="ents">возвращаемый список графич. обьектов</param>
        public void acadnet_select(Database db, string SpecSloy, string TypeObj, string NameBlk, ref List<Entity> ents)
        {
            // Any exception inside the scan is swallowed, so ents may come back holding only the
            // entities gathered before the failure.
            try
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    BlockTableRecord btr = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);


                    // Only model space is scanned. Matches are appended to the caller's list
                    // without clearing it first.
                    foreach (ObjectId objId in btr)
                    {
                        Entity ent = (Entity)tr.GetObject(objId, OpenMode.ForRead);

                        // An empty TypeObj hands every entity to _load_ents instead of applying
                        // any type filter below.
                        if (TypeObj == "") _load_ents(ent, ref ents);

                        else
                        {
                            // TypeObj is upper-cased before each comparison with the type
                            // constants. Polylines, lines and circles are added as clones, while
                            // block references are added as the opened objects themselves.
                            if (TypeObj.ToUpper() == PSM_PLY)
                            {
                                if (ent is Autodesk.AutoCAD.DatabaseServices.Polyline)
                                    ents.Add((Entity)ent.Clone());
                            }
                            // Block references are kept when NameBlk is empty, or when NameBlk
                            // equals the reference's name exactly.
                            if (TypeObj.ToUpper() == PSM_BRF)
                                if (ent is Autodesk.AutoCAD.DatabaseServices.BlockReference)
                                    if (NameBlk != "")
                                    {
                                        if (NameBlk == (ent as Autodesk.AutoCAD.DatabaseServices.BlockReference).Name)
                                            ents.Add(ent);
                                    }
                                    else
                                        ents.Add(ent);

                            // The line type also collects polylines, through the separate test on
                            // the next statement. The circle filter below keeps circles whose
                            // layer name contains SpecSloy; an empty SpecSloy matches every
                            // circle, because IndexOf("") is 0.
                            if (TypeObj.ToUpper() == PSM_LIN)
                                if (ent is Autodesk.AutoCAD.DatabaseServices.Line)
                                    ents.Add((Entity)ent.Clone());
                            if (TypeObj.ToUpper() == PSM_LIN && ent is Autodesk.AutoCAD.DatabaseServices.Polyline)
                                ents.Add((Entity)ent.Clone());
                            // Если окружность то филтруем по имени слоя
                            if (TypeObj.ToUpper() == PSM_CIR)
                                if (ent is Autodesk.AutoCAD.DatabaseServices.Circle)
                                    if (ent.Layer.IndexOf(SpecSloy) != -1)
                                        ents.Add((Entity)ent.Clone());





                        }

                    }


                    tr.Commit();
                }
            }
            catch { }
        }
        /// <summary>
        /// Инструмент получает ссылку на БД чертежа.
        /// </summary>
        public Database getDB()
        {
            // A null result means there is either no active document or no database obtainable
            // from it.
            var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null) return null;

            // Получаем базу данных
            var db = doc.TryGetDatabase();

            // A null database is passed back as null, so callers must check for null either way.
            if (db == null) return null;
            return db;
        }
        /// <summary>
        /// Инструмент получает минимальное значение из высотных значений трубы присоединенной к колодцу по значению глубины колодца.
        /// </summary>
        /// <param name="str">Колодец</param>
        /// <param name="pps">Список труб</param>
        public double get_civil_getminH(Autodesk.Civil.DatabaseServices.Structure str, List<Autodesk.Civil.DatabaseServices.Pipe> pps)
        {
            // 5000 serves as the starting value. It is returned unchanged when no pipe end lies
            // within 2 drawing units of the structure.
            double minH = 5000;
            int stop_in = 5;
            int stop_if_in = 0;
            Autodesk.Civil.DatabaseServices.Pipe col_pipe = null;
            foreach (Autodesk.Civil.DatabaseServices.Pipe pp in pps)

            {
                var pnt1 = pp.StartPoint;
                var pnt2 = pp.EndPoint;
                var str_point = str.Position;
                // расстояние от колодца до начала и конца трубы
                double AB1 = Math.Sqrt((pnt1.X - str_point.X) * (pnt1.X - str_point.X) +
                                      (pnt1.Y - str_point.Y) * (pnt1.Y - str_point.Y));
                // Distances are horizontal only: Z is ignored when deciding whether a pipe end
                // touches the structure.
                double AB2 = Math.Sqrt((pnt2.X - str_point.X) * (pnt2.X - str_point.X) +
                                      (pnt2.Y - str_point.Y) * (pnt2.Y - str_point.Y));

                // A pipe counts as connected when either of its ends is less than 2 units from the
                // structure's position in plan.
                if (AB1 < 2 || AB2 < 2) stop_if_in++;
                if (AB1 < 2) minH = Math.Min(minH, pnt1.Z);
                if (AB2 < 2) minH = Math.Min(minH, pnt2.Z);
                // After five connected pipes the scan stops, so any further connected pipes do not
                // affect the minimum. For example, with a structure at (0,0) and a pipe whose
                // start is at (1,0,98.5) and end at (50,0,97), AB1 is 1, so minH becomes 98.5.
                if (stop_if_in == stop_in) { break; }
            }

            // The result is the lowest Z among the nearby pipe ends, which is the lowest invert at
            // the structure.
            return minH;

        }
        /// <summary>
        /// Инструмент определяет угол поворота типового блока колодца по трубе присоединенной к нему.
        /// </summary>
        /// <param name="str">Колодец</param>
        /// <param name="pps">Список труб</param>
        public double get_civil_angel_typeColodec(Autodesk.Civil.DatabaseServices.Structure str, List<Autodesk.Civil.DatabaseServices.Pipe> pps)
        {
            // The first pipe with an end within 2 plan units of the structure decides the angle,
            // and the scan stops there.
            double minH = 5000;
            Autodesk.Civil.DatabaseServices.Pipe col_pipe = null;
            double AngleTC = 0;
            foreach (Autodesk.Civil.DatabaseServices.Pipe pp in pps)
            {
                //  Главное что-бы труба лежала точно на точке вставки. А городить иные алгоритмы нет смысла.
                var pnt1 = pp.StartPoint;
                var pnt2 = pp.EndPoint;
                var str_point = str.Position;
                // расстояние от колодца до начала и конца трубы
                double AB1 = Math.Sqrt((pnt1.X - str_point.X) * (pnt1.X - str_point.X) +
                                      (pnt1.Y - str_point.Y) * (pnt1.Y - str_point.Y));

                // A pipe starting at the structure is tested first; its end is only measured when
                // the start is too far away.
                if (AB1 < 2)
                {
                    col_pipe = pp;
                    // The angle is the pipe's direction from start to end, in radians, plus a
                    // quarter turn. For example, a pipe from (0,0) to (10,0) gives atan2(0,10)=0
                    // and a result of about 1.5708.
                    AngleTC = Math.Atan2(pnt2.Y - pnt1.Y, pnt2.X - pnt1.X) + Math.PI / 2;
                    break;
                }
                else
                {
                    if (col_pipe == null)
                    {
                        double AB2 = Math.Sqrt((pnt2.X - str_point.X) * (pnt2.X - str_point.X) +
                    (pnt2.Y - str_point.Y) * (pnt2.Y - str_point.Y));
                        // When the end point touches instead, the same start-to-end direction is
                        // used, so the angle does not depend on which end lies at the structure.
                        if (AB2 < 2)
                        {
                            AngleTC = Math.Atan2(pnt2.Y - pnt1.Y, pnt2.X - pnt1.X) + Math.PI / 2;
                            break;
                        }
                    }
                }

            }

            // 0 is returned when no pipe lies within 2 units of the structure.
            return AngleTC;

        }
        /// <summary>
        /// Формирует отчетный файл по колодцам и выводит в буфер обмена.
        /// </summary>
        [CommandMethod("PSM_CIVIL_COLS_LIST")]
        public void GET_COL_REG()
        {
            // cdd counts the structures written to the report, and the total appears in the
            // closing message.
            int cdd = 0;

            // Pipes are read without creating helper lines, and the same list is reused for every
            // structure.
            List<Autodesk.Civil.DatabaseServices.Structure> cols = get_colodecs();
            List<Autodesk.Civil.DatabaseServices.Pipe> pps = get_pipes();
            //Создаем отчет по колодцам
            string plc_text = "номер" + "\t" + "xyотм. дна" + "\t" + "поворот" + "\n";
            foreach (Autodesk.Civil.DatabaseServices.Structure col in cols)
            {
                cdd++;
                double minH = get_civil_getminH(col, pps);
                double col_rotat = get_civil_angel_typeColodec(col, pps);

                // Each row holds six tab-separated fields: name, X, Y, Z, the lowest pipe invert,
                // and the rotation in radians. Numbers are formatted with the current culture, so
                // the decimal separator follows system settings.
                plc_text = plc_text + col.Name + "\t" + col.Position.X + "\t" + col.Position.Y + "\t" + col.Position.Z + "\t" + minH + "\t" + col_rotat + "\n";
            }
            if (plc_text != "")
            {
                // The tab and newline separators let the text paste into a spreadsheet as rows and
                // columns.
                System.Windows.Forms.Clipboard.SetText(plc_text);
                MessageBox.Show("Реестр из " + cdd.ToString() + " колодцев в буфере обмена");
            }
        }
        /// <summary>
        /// Получить координату центра системы точек.
        /// </summary>
        /// <param name="ents">Принимает список графич. сущностей.</param>
        public Autodesk.AutoCAD.Geometry.Point2d acadnet_getcenter_collection(List<Autodesk.AutoCAD.DatabaseServices.Entity> ents)
        {
            // The minimum and maximum values start at opposite extremes, so the first qualifying
            // bounding box replaces them.
            double Xmax = double.MinValue;
            double Xmin = double.MaxValue;
            double Ymax = double.MinValue;
            double Ymin = double.MaxValue;
            foreach (Entity ent in ents)
            {

                // Линия реализация пример внутренних параметров класса ent
                if (ent is Autodesk.AutoCAD.DatabaseServices.Line)
                {
                    // Only lines longer than 1200 drawing units contribute to the center. All
                    // other entity types, and shorter lines, are ignored.
                    if ((ent as Autodesk.AutoCAD.DatabaseServices.Line).Length > 1200.0)
                    {
                        //Индивидуальные точки xyz для линии берутся из класса видимых границ ent
                        Autodesk.AutoCAD.DatabaseServices.Extents3d boundbox = ent.GeometricExtents;
                        // The line's geometric extents widen a combined bounding box across all
                        // qualifying lines.
                        Xmin = Math.Min(Xmin, boundbox.MinPoint.X);
                        Ymin = Math.Min(Ymin, boundbox.MinPoint.Y);
                        Xmax = Math.Max(Xmax, boundbox.MaxPoint.X);
                        Ymax = Math.Max(Ymax, boundbox.MaxPoint.Y);
                    }
                }
            }
            // The center is the midpoint of the combined box. For example, long lines spanning X
            // from 0 to 2000 and Y from 0 to 1500 give (1000, 750).
            return new Autodesk.AutoCAD.Geometry.Point2d(Xmin + (Xmax - Xmin) / 2, Ymin + (Ymax - Ymin) / 2);
        }
        /// <summary>
        /// Инструмент дает запрос on-line пользователю о выборе значения Да или Нет
        /// </summary>
        public string acadnet_GetBoolYesNot(string User_Msg)
        {
            Autodesk.AutoCAD.ApplicationServices.Document doc
                   = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Autodesk.AutoCAD.EditorInput.Editor ed = doc.Editor;
            // The prompt offers only the two keywords YES_RUS and NO_RUS, and the user's message
            // is placed on a new command-line prompt.
            Autodesk.AutoCAD.EditorInput.PromptKeywordOptions pko = new Autodesk.AutoCAD.EditorInput.PromptKeywordOptions("\n" + User_Msg + ": ");
            pko.Keywords.Add(YES_RUS);
            pko.Keywords.Add(NO_RUS);

            // The command line waits here for the user's answer before continuing.
            Autodesk.AutoCAD.EditorInput.PromptResult pr = ed.GetKeywords(pko);
            try
            {
                // The chosen keyword is returned, and callers compare it with YES_RUS. "0" is
                // returned only if reading the result throws.
                return pr.StringResult;
            }
            catch { return "0"; }
        }
        /// <summary>
        /// Размещение колодцев сети чертежа, в местоположения используя данные сети 
        /// </summary>
        [CommandMethod("PSM_CIVIL_COL_3D")]
        public void COMM_MAKE_COLODEC_3D()
        {
            List<string> objectBlock = new List<string>();
            // The answer is compared with YES_RUS, so any other reply, including "0", counts as
            // no.
            string stype_col = acadnet_GetBoolYesNot("для типовых");

            bool type_col = stype_col == YES_RUS;
            DateTime Start = DateTime.Now;
            List<Rotation_col> file_back = new List<Rotation_col>();
            List<Entity> colTurn = new List<Entity>();
            List<Autodesk.Civil.DatabaseServices.Pipe> pps = get_pipes();
            //Загрузим данные углов блоков. Для этого в коде будет переставлен угол блока(уголь для всех блоков одинаков)
            if (System.IO.File.Exists(psm_folders.BODY_3D + "\\ROTATE_2D.DWG"))
            {
                // Block references from ROTATE_2D.DWG provide the rotations. Each reference's name
                // is matched below against a structure's block name without "_3D".
                read_db(psm_folders.BODY_3D + "\\ROTATE_2D.DWG", "*", acad_commands.PSM_BRF, ref colTurn);
            }
            else { MessageBox.Show("Не найден файл углов поворотов: " + psm_folders.BODY_3D + "\\ROTATE_2D.DWG"); return; }

            // Проверим блоки колодцев на их работоспособность
            List<Autodesk.Civil.DatabaseServices.Structure> cols = get_colodecs();
            // ercol collects the names of structures that could not be parsed, and gotcol collects
            // block names that could not be created. kol_plus counts structures whose typical
            // drawing was found, and goto_col counts placed references.
            string ercol = "";
            string gotcol = "";
            int kol_plus = 0;
            int goto_col = 0;
            List<Entity> tocadobl = new List<Entity>();
            // Создадим блоки для типовых колодцев
            foreach (Autodesk.Civil.DatabaseServices.Structure col in cols)
            {
                // chek_full turns false when the name cannot be split into type and number, and
                // the structure is then skipped.
                bool chek_full = true;
                string ccbl_t = "";
                string num_col = "";
                try
                {
                    // Будем брать номер и тип колодца из имени А-ХХ, А-ХХХ

                    ccbl_t = col.Name.Split('-')[0].ToUpper().Replace(" ", "");
                    // A name with no dash makes index 1 throw. The catch records the name and
                    // marks the structure as not parsed.
                    num_col = col.Name.Split('-')[1].ToUpper().Replace(" ", "");
                    // The number is padded to three characters in the same way as in
                    // COMM_MAKE_COLODEC_TYPE, so "5" becomes "005".
                    if (num_col.Length == 1) num_col = "00" + num_col;
                    if (num_col.Length == 2) num_col = "0" + num_col;
                }
                catch { chek_full = false; ercol += col.Name + "; "; }
                // For example, the structure "А-5" yields the block "_ИКП_А_005_3D".
                string blockname = SET_STD_NANE_BOCK_COLDEC(ccbl_t, num_col) + "_3D";

                if (chek_full)
                {
                    // The typical drawings folder holds the block graphics, while the CENTER_2D
                    // folder holds optional drawings whose circles mark the insertion center.
                    string patch_til = psm_folders.BODY_3D + "\\ТИПОВЫЕ\\";
                    string patch_cam = psm_folders.BODY_3D + "\\КАМЕРЫ\\CENTER_2D\\";
                    string[] cr = new[] { ccbl_t, num_col };
                    // Typical drawings whose names contain "КЖ" or "КР" are excluded from the
                    // search.
                    string[] no_cr = new[] { "КЖ", "КР" };
                    // Both searches require the file name to contain the type and the padded
                    // number. For example, "А-5 ВК.dwg" normalizes to "А-005.DWG" and matches
                    // {"А","005"}.
                    string file_path_til = find_file(patch_til, cr, false, no_cr);
                    // The camera drawing is optional: when none is found, the center is computed
                    // from the typical drawing's geometry instead.
                    string file_path_cam = find_file(patch_cam, cr, false);
                    if (file_path_til != "")
                    {
                        kol_plus++;
                    }

                    if (file_path_til != "")
                    {
                        // Формирование блока: 2Д
                        List<Entity> tocadobl1 = new List<Entity>();
                        List<Entity> tocadobl2 = new List<Entity>();
                        // All entities of the typical drawing are read into tocadobl1, and they
                        // become the block's graphics.
                        read_db(file_path_til, "*", "", ref tocadobl1);
                        // Only circles selected with IKP_CNT are read from the camera drawing, and
                        // the first one found marks the block origin.
                        if (file_path_cam != "")
                            read_db(file_path_cam, IKP_CNT, acad_commands.PSM_CIR, ref tocadobl2);
                        if (tocadobl1 != null)
                            if (tocadobl1.Count > 0) // Если спецификейшн колодца найдена
                            {

                                double Xzero = 0.0;
                                double Yzero = 0.0;
                                if (tocadobl2.Count > 0) // Если спецификейшн колодца найдена
                                {
                                    // The center of the first circle found becomes the point that
                                    // will sit at the structure's position.
                                    Xzero = (tocadobl2[0] as Autodesk.AutoCAD.DatabaseServices.Circle).Center.X;
                                    Yzero = (tocadobl2[0] as Autodesk.AutoCAD.DatabaseServices.Circle).Center.Y;
                                }
                                else
                                {
                                    // Without a center circle, the midpoint of the bounding box of
                                    // lines longer than 1200 units is used.
                                    var point2d = acadnet_getcenter_collection(tocadobl1);
                                    Xzero = point2d.X;
                                    Yzero = point2d.Y;
                                }

                                ObjectId objId = new ObjectId();
                                double Angle = 0;
                                bool test_angle = false;
                                // The rotation is taken from the first reference in ROTATE_2D
                                // whose name equals the block name without "_3D". If none matches,
                                // Angle stays 0.
                                foreach (Entity tm in colTurn)
                                {
                                    try
                                    {
                                        // An entry that is not a block reference fails this
                                        // comparison and lands in the catch below, which shows a
                                        // message box.
                                        if ((tm as Autodesk.AutoCAD.DatabaseServices.BlockReference).Name == blockname.Replace("_3D", ""))
                                        {
                                            Angle = (tm as Autodesk.AutoCAD.DatabaseServices.BlockReference).Rotation;
                                            test_angle = true;
                                            break;
                                        }
                                    }
                                    catch (System.Exception ee)
                                    {
                                        MessageBox.Show(ee.Message + '\n' + "Name = " + (tm as Autodesk.AutoCAD.DatabaseServices.BlockReference).Name + '\n' + "BN = " + blockname);
                                    }
                                }
                                try
                                {
                                    // objectBlock lists the block names built during this run; a
                                    // name already in it skips this whole branch.
                                    bool callbl = true;
                                    if (objectBlock.Count > 0)
                                    {
                                        // каждый блок колодца создается раз а потом используется много раз нужен фильтр от дублей.
                                        if (objectBlock.IndexOf(blockname) != -1) { callbl = false; }
                                    }
                                    // для создания блока колодца необходимо выполнение этого условия
                                    if (callbl)
                                    {
                                        // This substring search runs before creation, so it
                                        // reports whether a matching definition already existed in
                                        // the drawing.
                                        bool blk_exists = acadnet_Blocks_AddByName_(blockname, ref objId, true);
                                        // Создадим блок типового колодца
                                        if (acadnet_Blocks_AddByName_(blockname, ref objId, false))
                                        {
                                            // Запишем его в список уже созданных блоколв для фильтрации дублей
                                            objectBlock.Add(blockname);
                                            // сместим точку вставки блок в центр блока
                                            for (int q = 0; q < tocadobl1.Count; q++)
                                            {
                                                // Every entity is shifted by the negated center, so
                                                // the center point becomes the block origin. For
                                                // example, with center (1500,800), a point at
                                                // (1600,900) moves to (100,100).
                                                Autodesk.AutoCAD.Geometry.Vector3d vecTransltion =
                                                    new Autodesk.AutoCAD.Geometry.Vector3d(-Xzero, -Yzero, 0);
                                                Autodesk.AutoCAD.Geometry.Matrix3d translation =
                                                    Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(vecTransltion);
                                                tocadobl1[q].TransformBy(translation);
                                            }
                                            // Добавим графику блока
                                            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                                            Database db = doc.Database;
                                            // Graphics are appended only when no matching block
                                            // existed, so an existing definition in the drawing is
                                            // not filled a second time.
                                            if (!blk_exists) acadnet_add_entity_to_DataBase(doc, db, blockname, tocadobl1);

                                            // Образим блок колодца в B-ref  "ИКП"_ХХ_ХХХ
                                            Autodesk.AutoCAD.DatabaseServices.BlockReference bref = acadnet_Create_BlockReference(objId, col.Position, 0.001);
                                            // Изменим угол ==колодца или задан фиксированый углол колодца для всех
                                            bref.Rotation = Angle;
                                            // добавим  в  массив B-REF"ИКП"_ХХ_ХХХ для добавления в БД чертежа
                                            tocadobl.Add(bref);
                                            // Each successful placement also adds one reference to
                                            // tocadobl, so goto_col and tocadobl.Count stay equal.
                                            goto_col++;
                                        }
                                        // Если нулевой ответ от системы
                                        else { gotcol += blockname + ";  "; }
                                    }
                                }
                                catch { }

                            }
                    }

                }
            }
            // Добавим в файл чертежа все B-REF"ИКП"_ХХ_ХХХ
            acad_Func.add_Ents(tocadobl, "");
            // The end time is taken after all references have been handed to acad_Func.add_Ents.
            DateTime End = DateTime.Now;
            // The message compares the number of placed references with the total number of
            // structures, including those skipped for parse failures or missing drawings.
            MessageBox.Show("Начало расстановки: " + Start + '\n' + "Конец расстановки: " + End + '\n' + "Расставлено: " + tocadobl.Count + " из " + cols.Count);
            string cons_er = "нет ошибок";
            if (gotcol != "") cons_er = "Что-то пошло не так!!! Не были расставлены колодцы: " + '\n' + gotcol;
        }
    }
}
