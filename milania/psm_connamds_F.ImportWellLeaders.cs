using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using milevo;
using obmevel.psm_knl.psm_Kernel;
using obmevel.psm_knl.psm_Global;
using Autodesk.AutoCAD.Geometry;
using obmevel.psm_knl.psm_User;


using milania;
     
    public partial class psm_connamds_F
    {
        [CommandMethod("PSM_CIRCLE_FROM_FILE")]
        [CommandMethod("PSM_ADD_FROM_FILE")]
        public void COMM_MAKE_CIRCLE()
        {
            OpenFileDialog dlg_in = new OpenFileDialog();
            if ((dlg_in.ShowDialog() == DialogResult.OK) && (dlg_in.FileName != null))
            {
                // The file is read as code page 1251 (Cyrillic).
                string[] sFileData = System.IO.File.ReadAllLines(dlg_in.FileName, Encoding.GetEncoding(1251));
                List<Entity> ents = new List<Entity>();
                foreach (string s in sFileData)
                {
                    string[] coords = s.Split('\t');
                    if (coords.Length >= 3)
                    {
                        // A line whose numbers fail to parse is skipped without a message.
                        try
                        {
                            // Both ',' and '.' are replaced with the current culture's separator,
                            // so either decimal mark parses.
                            string decimalDelemler = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                            // The file columns are name, Y, X. "P1\t100.5\t200,25" gives a circle
                            // at X 200.25, Y 100.5 labelled "P1".
                            double yc = Convert.ToDouble(coords[1].Replace(",", decimalDelemler).Replace(".", decimalDelemler));
                            double xc = Convert.ToDouble(coords[2].Replace(",", decimalDelemler).Replace(".", decimalDelemler));

                            // Radius 1 in the XY plane; the label sits 1 unit up and right with
                            // height 3.5.
                            Circle cr = new Circle(new Point3d(xc, yc, 0), new Vector3d(0, 0, 1), 1);
                            ents.Add(cr);
                            DBText tx = new DBText();
                            tx.Position = new Point3d(xc + 1, yc + 1, 0);
                            tx.TextString = coords[0];
                            tx.Height = 3.5;
                            ents.Add(tx);
                        }
                        catch
                        {
                        }
                    }
                }
                acad_Func.add_Ents(ents, false);
            }
        }
        /// <summary>
        /// Returns radians in (-π, π], measured from the +X axis toward p2.
        /// </summary>
        public double MyAng(Point2d p1, Point2d p2)
        {

            double xDiff = p2.X - p1.X;
            double yDiff = p2.Y - p1.Y;
            return Math.Atan2(yDiff, xDiff);
        }
#if PSM_REPEAT // repeated in psm_connamds_F.RouteCommands.cs, whose fuller copy is built
        [CommandMethod("PSM_CIR_ANG")]
        public void COMM_ANG()
        {
            Entity e1 = null; bool ok;
            acad_Func.get_ent("окружность 1", out ok, out e1);
            if (!ok || !(e1 is Circle)) { return; }
            Entity e2 = null;
            acad_Func.get_ent("окружность 2", out ok, out e2);
            if (!ok || !(e2 is Circle)) { return; }
            double angle = MyAng(acad_Func.Pnt3dToPnt2d((e1 as Circle).Center), acad_Func.Pnt3dToPnt2d((e2 as Circle).Center));
            MessageBox.Show((180 * angle / Math.PI).ToString());
        }
#endif

        


        [CommandMethod("PSM_CONSOLE_TOOL")]
        public void comm_console_tool()
        {
            try
            {
                ToolBars tls = new ToolBars();
                tls.Show();
            }
            catch
            {
                MessageBox.Show("Ошибка 67: Не могу создать панель инструментов");
            }
        }


        [CommandMethod("PSM_PSW_PROJ_TS")]
        public void comm_pasword_ts_project()
        {
            // Pipes are grouped by the name of the object from GetSecObj, so each name is listed
            // once, with the numbers of its pipes, each as "n-n", joined by ", ". A pipe without a
            // section keeps its number and is not listed.
            Dictionary<string, string> trss = new Dictionary<string, string>();
            int i = 0;
            foreach (Trassa trs in psm_Vars.PrTrasses)
            {
                foreach (Communic trb in trs.Trubs)
                {
                    i++;
                    var t = trb.GetSecObj();
                    if (t == null) continue;
                    if (trss.Keys.Contains(t.Name))
                    {
                        trss[t.Name] += ", " + i.ToString() + "-" + i.ToString();
                    }
                    else
                    {
                        trss.Add(t.Name, i.ToString() + "-" + i.ToString());
                    }
                }
            }
            obmevel.psm_knl.Sec_Clsses.SecUserCollection sc = psm_Vars.psm_lib.Secs;
            {
                string lst = "";
                foreach (var t in trss)
                {
                    var tt = sc.FindByName(t.Key);
                    if (tt != null)
                    {
                        lst += tt.USER_DECRIPTION_SEC(t.Value) + "\r\n";
                    }
                }
                // The clipboard is written only when at least one name was found in the library.
                if (lst != "") { Clipboard.SetText(lst); }
            }
        }
        [CommandMethod("PSM_POLY_FROM_BUFFER_XY")]
        public void comm_import_XY()
        {
            acad_comm_import_polyline(false, 0);
        }
        [CommandMethod("PSM_POLY_FROM_BUFFER_YX")]
        public void comm_import_YX()
        {
            acad_comm_import_polyline(true, 0);
        }
        [CommandMethod("PSM_POLY_FROM_BUFFER_XY_12345")]
        public void comm_import_XY_12345()
        {
            acad_comm_import_polyline(false, 1);
        }
        [CommandMethod("PSM_POLY_FROM_BUFFER_YX_12345")]
        public void comm_import_YX_12345()
        {
            acad_comm_import_polyline(true, 1);
        }
        [CommandMethod("PSM_POLY_COORD_SWAP_XY")]
        public void comm_pl_swap_YX()
        {
            Entity ent = null; bool ok;
            acad_Func.get_ent("Укажите полилинию", out ok, out ent);
            if (!ok) { return; }
            if (ent is Polyline)
            {
                // A clone is changed and added, so the picked polyline stays as it was.
                Entity e = (Entity)ent.Clone();
                Polyline pl = e as Polyline;
                int cnt = pl.NumberOfVertices;
                for (int i = 0; i < cnt; i++)
                {
                    Point2d pnt = pl.GetPoint2dAt(i);
                    // Swapping X and Y mirrors each vertex across the line y = x. Bulges are not
                    // changed.
                    pl.SetPointAt(i, new Point2d(pnt.Y, pnt.X));
                }
                acad_Func.add_Ent(pl);
            }
        }

        public void acad_comm_import_polyline(bool invert, int startInd)
        {
            try
            {

                string cbtext = Clipboard.GetText();
                if (cbtext.Trim() == "")
                {
                    MessageBox.Show("Буфер обмена пуст :(");
                    return;
                }
                // The clipboard text is cut at every letter 's', and each piece becomes its own
                // polyline in the plain mode.
                string[] arrays = cbtext.Split('s');

                foreach (string vertexes in arrays)
                {


                    string[] arr = vertexes.Trim().Split('\n');
                    Polyline pl = new Polyline();

                    int i = 0;
                    foreach (string pnt in arr)
                    {
                        // In the numbered mode a "1 2 3 4 5" header line ends the current
                        // polyline, adds it and starts a new one with the vertex index reset to 0.
                        if ((pnt.Trim() == "1 2 3 4 5") && (startInd != 0))
                        {
                            acad_Func.add_Ent(pl);
                            pl = new Polyline();
                            i = 0;
                        }
                        else
                            try
                            {
                                // Tabs become spaces so tab- and space-separated columns split
                                // alike. With startInd 1, "7\t10.5\t20.3" gives x = 10.5 and y =
                                // 20.3, and the first column is ignored.
                                string pnt1 = pnt.Replace('\t', ' ').Trim();
                                string[] pnts = pnt1.Split(' ');
                                if (pnts.Length < 2) { continue; }
                                double x = 0, y = 0;
                                // Lines with fewer than two parts or a non-numeric coordinate are
                                // skipped without stopping the polyline. TryParse reads with the
                                // current culture.
                                if (!double.TryParse(pnts[startInd], out x)) { continue; }
                                if (!double.TryParse(pnts[startInd + 1], out y)) { continue; }
                                Point2d p1_h = (invert) ? new Point2d(y, x) : new Point2d(x, y);
                                pl.AddVertexAt(i, p1_h, 0, 0, 0);
                                i++;
                            }
                            catch
                            {
                            }
                    }
                    // In the numbered mode polylines are added at header lines, so only the plain
                    // mode adds one polyline per piece here.
                    if (startInd == 0)
                    { acad_Func.add_Ent(pl); }
                }
            }
            catch { System.Windows.Forms.MessageBox.Show("НЕ ПОЛУЧИЛОСЬ!"); }
        }

        public List<Entity> getMLS()
        {
            bool ok;
            Entity ent = null;
            acad_Func.get_ent("Укажите мультивыноску", out ok, out ent);
            // With nothing picked, acad_comm_col_num_add runs on a new instance and null is
            // returned, so callers stop.
            if (ent == null)
            {
                psm_connamds_F ccf = new psm_connamds_F();
                ccf.acad_comm_col_num_add();
                return null;
            }
            if (!(ent is MLeader))
            {
                MessageBox.Show("Выбранный элемент не является мультивыноской");
                return null;
            }
            string layer = ent.Layer;
            List<Entity> ents = new List<Entity>();
            // Returns every multileader on the picked one's layer, including the picked one.
            acad_Func.get_Ents_criteria_type_layer("MULTILEADER", layer, ref ents);
            return ents;
        }

        [CommandMethod("PSM_COL_DBL_MARKER")]
        public void COMM_DARW_COL_DBL_MARKER()
        {

            List<Entity> ents = getMLS();
            if (ents == null) { return; }
            List<ElemDel> items = new List<ElemDel>();
            foreach (Entity e in ents)
            {
                items.Add(new ElemDel(e));
            }
            // Every pair is visited in both orders, so each leader whose text repeats is coloured
            // 1 (red in the AutoCAD Color Index) on its own turn as e1.
            foreach (ElemDel e1 in items)
                foreach (ElemDel e2 in items)
                    if (!e1.del && !e2.del)
                        if (e1.e.ObjectId.OldId != e2.e.ObjectId.OldId)
                        {
                            string s1 = (e1.e as MLeader).MText.Text;
                            string s2 = (e2.e as MLeader).MText.Text;
                            if (s1 == s2)
                            {
                                acad_Func.SetColor_ByID(e1.e.ObjectId, 1);
                                acad_Func.SetColor_ByID(e1.e.ObjectId, 1);
                            }
                        }
        }
        [CommandMethod("PSM_COL_DEL_NUM")]
        public void COMM_DARW_COL_DEL_NUM()
        {
            List<Entity> ents = getMLS();
            if (ents == null) { return; }
            List<ElemDel> items = new List<ElemDel>();
            foreach (Entity e in ents)
            {
                items.Add(new ElemDel(e));
            }
            {
                int i = 0;
                foreach (ElemDel e1 in items)
                {
                    // A leader is marked only against partners not yet marked, so of each group of
                    // duplicates the last one met stays and the rest are deleted.
                    foreach (ElemDel e2 in items)
                        if (!e1.del && !e2.del)
                            if (e1.e.ObjectId.OldId != e2.e.ObjectId.OldId)
                            {
                                string s1 = (e1.e as MLeader).MText.Text;
                                string s2 = (e2.e as MLeader).MText.Text;
                                Point3d p1 = (e1.e as MLeader).GetVertex(0, 0);
                                Point3d p2 = (e2.e as MLeader).GetVertex(0, 0);

                                if ((p1.X == p2.X) && (p1.Y == p2.Y) && (s1 == s2))
                                {
                                    // i counts the outer loop, so items[i] is e1.
                                    items[i].del = true;
                                }
                            }

                    i++;
                }
                {
                    // Deletion runs only after all marking is done, so the comparison loop never
                    // reads an erased leader.
                    int j = 0;
                    foreach (ElemDel e in items)
                    {
                        if (e.del)
                        {
                            acad_Func.delete_EntById(e.e.ObjectId);
                            j++;
                        }


                    }
                    MessageBox.Show("Удалил совпадающие мультивыноски " + j.ToString() + " шт. из " + items.Count.ToString());
                }
            }

        }

        public bool getPOSML(MLeader ml, ref Point3d ret)
        {
            // Probes leader line indexes 0 to 9 and returns vertex 0 of the first one that exists.
            // Returns false if none does.
            for (int i = 0; i < 10; i++)
            {
                try
                {
                    ret = ml.GetVertex(i, 0);
                    return true;
                }
                catch
                {

                }
            }
            return false;
        }
        [CommandMethod("PSM_TRS_CONNECTS")]
        public void COMM_TRS_CONN()
        {

            FrmSummTrs frm = new FrmSummTrs();
            frm.Show();

        }

        [CommandMethod("PSM_TRS_COL_BLK")]
        public void COMM_COL_BLK()
        {
            if (psm_Vars.psmSettings == null) { MessageBox.Show("Ошибка 17 Настройки не определены"); return; }
            string[] attrName = null;
            try { attrName = psm_Vars.psmSettings.AttColNumColBlk.Split(';'); }
            catch { }
            bool del = false;
            // An error is shown when the setting is missing or its first name is blank.
            if (attrName == null) { del = true; }
            else if (attrName.Length == 0) { del = true; }
            else { del = attrName[0].Trim() == ""; }
            if (del)
            {
                MessageBox.Show("Ошибка 18 Имя атрибута (настройка № 62) не задано"); return;
            }
            obmevel.psm_knl.psm_Kernel.Trasses trasses = psm_Vars.PrTrasses;
            if (trasses == null) { MessageBox.Show("Ошибка 15 Нет проектируемых трсасс или они не загружены."); return; }
            if (trasses.Count == 0) { MessageBox.Show("Ошибка 15 Нет проектируемых трсасс или они не загружены."); return; }
            // Only routes for which isCanColodec is true take part.
            List<Trassa> trss = trasses.ToList().FindAll(x => x.isCanColodec() == true);
            if (trss.Count == 0) { MessageBox.Show("Ошибка 16 Нет проектируемых трсасс удовлетворяющих условию для назначения номеров колодцев."); return; }
          
            {
                bool okC;
                Entity entB;
                acad_Func.get_ent("Укажите блок", out okC, out entB);
                if (!okC) { return; }
                if (!(entB is BlockReference))
                {
                    return;
                }
                string nameBlock = (entB as BlockReference).OriginalNameBlock();
                List<Entity> blocks = new List<Entity>();
                acad_Func.get_Ents_criteria_block_ByOrigName(nameBlock, ref blocks);
                if (blocks.Count == 0) { return; }
                int ok = 0;
                int allC = 0;
                double dop = obmevel.psm_knl.psm_Global.psm_Vars.psmSettings.DopuskPlanLen;
                // The tolerance is passed on squared, e.g. 0.5 becomes 0.25.
                dop = dop * dop;
                foreach (Trassa items in trss)
                {
                    // CanSave is reset first, so only routes that have CanSave true after the
                    // matching loop are saved below.
                    items.CanSave = false;
                }
                foreach (var e in blocks)
                {
                    // Blocks with an empty value in the configured attributes are ignored. Every
                    // other block is tried against every eligible route, so ok can exceed the
                    // number of blocks.
                    string user_num_col = (e as BlockReference).GetAtrVal(attrName);
                    if (user_num_col.Trim() != "")
                    {
                        foreach (var items in trss)
                        {

                            Point3d p = (e as BlockReference).Position;
                            psm_point2d point = new psm_point2d(p.X, p.Y);

                            if (items.SetNumColodec(point, user_num_col, ref allC, dop)) { ok++; }
                        }

                    }

                }

                // When no block matched, nothing is saved and no report is shown.
                if (ok > 0)
                {
                    int cnt = 0;
                    foreach (var items in trss)
                    {
                        // CanSave is cleared again after saving.
                        if (items.CanSave) { cnt++;  items.SaveLocal_Data_Segments(true); items.CanSave =false; }
                    }
                    MessageBox.Show("Результат выполнения команды PSM_TRS_COL_BLK: " + '\n' + '\n' + "1) Найдены " + ok + " номеров колодцев из " + allC + " возможных" + '\n' + "2) Обработано " + cnt.ToString() + " проект. трасс: " + '\n' +
                        "3) Обработано " + blocks.Count + " элементов (блоков) в плане.");
                }
            }
        }
        [CommandMethod("PSM_COL_GET_NUM")]
        public void COMM_DARW_COL_FND_NUMCOL()
        {
            COL_FND_NUMCOL_TRASSA(null);
        }
        [CommandMethod("PSM_COL_GET_NUM_ML")]
        public void COMM_DARW_COL_FND_NUMCOL_ML()
        {
            COL_FND_NUMCOL_TRASSA_ML();
        }
        [CommandMethod("PSM_PIKET_EDIT_ML")]
        public void COMM_PIKETS_EDIT_ML()
        {
            COMM_TRASSA_PIKET_ML_EDIT();
        }

        public string ReplaceNumUgol(string name, ref int n)
        {
            if (name.IndexOf("УПГ") != -1)
            {
                // Every "УПГ" in the name gets the same number, and n advances once per name. With
                // n = 3, "УПГ" becomes "УПГ3" and n becomes 4.
                name = name.Replace("УПГ", "УПГ" + n.ToString());
                n++;
            }
            return name;
        }

        [CommandMethod("PSM_GET_PIK_BUFFER")]
        public void COMM_GET_PIK_BUFFER()
        {
            Trasses trassy = psm_Vars.PrTrasses;
            if (trassy == null) { System.Windows.Forms.MessageBox.Show("Ошибка 8: Проектируемые трассы не загружены в ПС Профиль"); return; }
            if (trassy.Count == 0) { System.Windows.Forms.MessageBox.Show("Ошибка 8: Проектируемые трассы не загружены в ПС Профиль"); return; }
            string CTX = null;
            // If the clipboard cannot be read, the command ends without a message.
            try { CTX = Clipboard.GetText(); }
            catch { return; }
            // Each clipboard line is a candidate. Its first tab-separated column is matched,
            // trimmed and case-insensitive, against NameHar1 of a point, and Find takes the first
            // match.
            List<string> ctx = CTX.Split('\n').ToList();
            int cnt = 0;
            int allcc = 0;
            // The counter is shared by all routes, so "УПГ" numbers run on across routes instead
            // of restarting.
            int uglcnt = 1;
            foreach (Trassa tr in trassy)
            {
                int trs_cnt = 0;
                foreach (Communic c in tr.Trubs)
                {
                    {
                        string oldName = c.AXE.NameHar1();
                        string name = ctx.Find(x => x.Split('\t')[0].Trim().ToUpper() == oldName.Trim().ToUpper());
                        if (name != null)
                        {
                            trs_cnt++;
                            // The whole matched line is stored first, then replaced by part 1, a
                            // tab and the numbered part 2.
                            c.AXE.NameHar = name;
                            piket p1 = c.AXE.PlanSegment;
                            string sn1 = functions.Trassa_Generate_PiketName(tr, p1);
                            string newNameZ = ReplaceNumUgol(c.AXE.NameHar2(), ref uglcnt);
                            c.AXE.NameHar = c.AXE.NameHar1() + '\t' + newNameZ;
                            MLeader ml_l = null;
                            // The leader arrow is at the point and its text is offset 7 units in X
                            // and Y.
                            acad_Func.acadnet_add_MLeader(newNameZ + '\n' + sn1, new Point3d(p1.x, p1.y, 0), new Point3d(p1.x + 7, p1.y + 7, 0), ref ml_l);
                            acad_Func.add_Ent(ml_l);

                        }
                        // The GetBase point is matched as well only for the pipe whose
                        // GetNextTrb(1) is null.
                        if (c.GetNextTrb(1) == null)
                        {
                            oldName = c.AXE.GetBase().NameHar1();
                            name = ctx.Find(x => x.Split('\t')[0].Trim().ToUpper() == oldName.Trim().ToUpper());
                            if (name != null)
                            {
                                trs_cnt++;
                                c.AXE.GetBase().NameHar = name;
                                piket p1 = c.AXE.PlanSegment.GetBase();
                                string sn1 = functions.Trassa_Generate_PiketName(tr, p1);
                                string newNameZ = ReplaceNumUgol(c.AXE.GetBase().NameHar2(), ref uglcnt);
                                c.AXE.GetBase().NameHar = c.AXE.GetBase().NameHar1() + '\t' + newNameZ;
                                MLeader ml_l = null;
                                acad_Func.acadnet_add_MLeader(newNameZ + '\n' + sn1, new Point3d(p1.x, p1.y, 0), new Point3d(p1.x + 7, p1.y + 7, 0), ref ml_l);
                                acad_Func.add_Ent(ml_l);
                            }
                        }
                    }
                }
                // A route is saved only when at least one of its points matched.
                if (trs_cnt > 0)
                {
                    allcc += trs_cnt; cnt++;

                    tr.SaveLocal_Data_Segments();
                }
            }
            if (cnt > 0)
            {
                MessageBox.Show("Найдены " + allcc.ToString() + " описаний точек " + '\n' + "для " + cnt.ToString() + " трасс");
            }
        }
        [CommandMethod("PSM_COL_GET_NUM_TRASSA")]
        public void COMM_DARW_COL_FND_NUMCOL_TRS()
        { try { if (psm_Vars.ActiveTrassa == null) { MessageBox.Show("Ошибка 7. Трасса не выбрана. " + '\n' + "Запустите ПС Профиль и выберите с списке нужную трассу."); return; } COL_FND_NUMCOL_TRASSA(psm_Vars.ActiveTrassa); } catch { MessageBox.Show("Ошибка 0. В Инициализации данных"); } }
        public bool IsValidDML(ref posML pml, MLeader ml)
        {
            if (ml.MText != null)
            {
                try
                {
                    Point3d pnt = new Point3d(0, 0, 0);
                    // pml is set only when the text is not blank and a vertex was found. Otherwise
                    // it is left unchanged and false is returned.
                    if ((ml.MText.Text.Trim() != "") && getPOSML(ml, ref pnt))
                    {
                        pml = new posML(pnt, ml.MText.Text, ml.ObjectId);
                        return true;
                    }
                }
                catch
                {

                }

            }
            return false;
        }


    }
