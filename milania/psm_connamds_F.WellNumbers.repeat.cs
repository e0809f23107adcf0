/*
 * Collects AutoCAD multileaders and lines them up against the pipes of the loaded routes. The
 * commands find and delete duplicate leaders, copy leader text into well numbers or point names by
 * position, and create new leaders from clipboard rows. They also export a tab-separated well
 * table to the clipboard, rescale single-pipe route axes and stretch selected geometry along X.
 * The route list comes from psm_Vars.PrTrasses or psm_Vars.ActiveTrassa. A route is written back
 * with SaveLocal_Data_Segments only after its pipes have been changed.
 */
using System;
using System.Collections.Generic;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using System.Windows.Forms;
using System.Linq;
using System.Windows.Controls;

using milevo;
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_Kernel;
using psm_atm;
using milania;
using obmevel.psm_knl.psm_User;

public partial class psm_connamds_F
{

    #region СОВПАДАЮЩИЕ

    /// <summary>
    /// Compares every ordered pair of leaders by their MText text. The first leader of each
    /// matching pair is recoloured with colour 1, so in the end every leader whose text occurs more
    /// than once is coloured. Only the text is compared; position plays no part.
    /// </summary>
    [CommandMethod("PSM_COL_DBL_MARKER")]
    public void COMM_DARW_COL_DBL_MARKER()
    {
        var mls = getMLS();
        if (mls == null) return;
        var list_ent = new List<ElemDel>();
        foreach (var m in mls)
            list_ent.Add(new ElemDel(m));

        foreach (var m1 in list_ent)
        {
            foreach (var m2 in list_ent)
            {
                if (m1.del || m2.del) continue;
                // Skips a leader compared with itself, matched by its ObjectId.OldId.
                if (((DBObject)m1.e).ObjectId.OldId == ((DBObject)m2.e).ObjectId.OldId) continue;
                var st1 = (m1.e as MLeader).MText.Text;
                var st2 = (m2.e as MLeader).MText.Text;
                if (st1 != st2) continue;
                acad_Func.SetColor_ByID(((DBObject)m1.e).ObjectId, 1);
                acad_Func.SetColor_ByID(((DBObject)m1.e).ObjectId, 1);
            }
        }
    }

    /// <summary>
    /// Deletes leaders that have both the same first vertex and the same text as another leader,
    /// then reports how many it removed. With three identical leaders A, B and C in list order, the
    /// outer pass on A marks A against B and the pass on B marks B against C. C is skipped against
    /// both because they are already marked, so one leader of each group survives: the last one in
    /// the list.
    /// </summary>
    [CommandMethod("PSM_COL_DEL_NUM")]
    public void COMM_DARW_COL_DEL_NUM()
    {
        var mls = getMLS();
        if (mls == null) return;
        var list_ent = new List<ElemDel>();
        foreach (var m in mls)
            list_ent.Add(new ElemDel(m));

        {
            // ii follows the position of m1 in list_ent, so the mark is set on the outer element
            // and not on m2.
            int ii = 0;
            foreach (var m1 in list_ent)
            {
                foreach (var m2 in list_ent)
                {
                    // Once m1 is marked, the rest of its inner pass is skipped. A marked m2 is
                    // never matched again, so a deleted leader cannot remove its last surviving
                    // twin.
                    if (m1.del || m2.del) continue;
                    if (((DBObject)m1.e).ObjectId.OldId == ((DBObject)m2.e).ObjectId.OldId) continue;
                    var st1 = (m1.e as MLeader).MText.Text;
                    var st2 = (m2.e as MLeader).MText.Text;
                    var p1 = (m1.e as MLeader).GetVertex(0, 0);
                    var p2 = (m2.e as MLeader).GetVertex(0, 0);
                    // The coordinates must be exactly equal; there is no tolerance, unlike the
                    // matching in COL_FND_NUMCOL_TRASSA.
                    if (p1.X != p2.X || p1.Y != p2.Y || st1 != st2) continue;
                    list_ent[ii].del = true;
                }

                ii++;
            }

            {
                // Deletion runs as a separate pass after all pairs are compared, so no entity is
                // removed while it can still be read by the comparison loop.
                int n = 0;
                foreach (var m1 in list_ent)
                {
                    if (!m1.del) continue;
                    acad_Func.delete_EntById(((DBObject)m1.e).ObjectId);
                    n++;
                }

                MessageBox.Show("Удалил совпадающие мультивыноски " + n.ToString() + " шт. из " + list_ent.Count.ToString());
            }
        }
    }

    public bool getPOSML(MLeader ml, ref Point3d ret)
    {
        for (int i = 0; i < 10; i++)
        {
            try
            {
                ret = ml.GetVertex(i, 0);
                return true;
            }
            catch { continue; }
        }

        return false;
    }

    #endregion

    #region НОМЕРА КОЛОДЦЕВ

    /// <summary>
    /// Runs the position matching over all loaded design routes, because null tells
    /// COL_FND_NUMCOL_TRASSA not to limit it to one route.
    /// </summary>
    [CommandMethod("PSM_COL_GET_NUM")]
    public void COMM_DARW_COL_FND_NUMCOL()
    {
        COL_FND_NUMCOL_TRASSA(null);
    }

    /// <summary>
    /// If name contains "УПГ", every occurrence is followed by the current counter and n goes up by
    /// one for the whole name. For example, name "УПГ" with n = 3 gives "УПГ3" and leaves n at 4.
    /// Names without it come back unchanged and leave n as it was.
    /// </summary>
    public string ReplaceNumUgol(string name, ref int n)
    {
        if (name.IndexOf("УПГ") != -1)
        {
            name = name.Replace("УПГ", "УПГ" + n.ToString());
            n++;
        }

        return name;
    }

    /// <summary>
    /// Matches clipboard rows to route points by their first tab-separated field and stores each
    /// matched row as the point's NameHar. The "УПГ" part is then numbered and a leader with that
    /// text and the picket name is drawn at the point.
    /// </summary>
    [CommandMethod("PSM_GET_PIK_BUFFER")]
    public void COMM_GET_PIK_BUFFER()
    {
        var TRSS = (Trasses)(psm_Vars.PrTrasses);
        if (TRSS == null)
        {
            MessageBox.Show("Ошибка 8: Проектируемые трассы не загружены в ПС Профиль");
            return;
        }

        if (TRSS.Count == 0)
        {
            MessageBox.Show("Ошибка 8: Проектируемые трассы не загружены в ПС Профиль");
            return;
        }

        // If reading the clipboard throws, the command ends quietly without a message.
        string s = null;
        try
        { s = Clipboard.GetText(); }
        catch { return; }
        // Splits on '\n' only. A row copied with a CRLF ending keeps its '\r', which the Trim in
        // the comparison ignores.
        var ss = s.Split('\n').ToList();

        int ttt = 0;
        int hh_all = 0;
        // The "УПГ" counter starts at 1 and is shared by all routes and points. Numbers therefore
        // keep rising across routes in the order the routes and pipes are visited.
        int nnnn = 1;
        //******************************************************
        foreach (Trassa t in TRSS)
        {
            int hh = 0;

            foreach (Communic trb in t.Trubs)
            {
                string oldName = trb.AXE.NameHar1();
                // The comparison ignores case and surrounding spaces on both sides, and Find
                // returns the first row that matches.
                string hh_FOUND = ss.Find(x => x.Split('\t')[0].Trim().ToUpper() == oldName.Trim().ToUpper());
                if (hh_FOUND != null)
                {
                    hh++;
                    // The full clipboard row is stored first, so NameHar2 on the next lines reads
                    // that row's later fields.
                    trb.AXE.NameHar = hh_FOUND;
                    piket PP = trb.AXE.PlanSegment;
                    string NN = functions.Trassa_Generate_PiketName(t, PP, null, false);

                    string aaa = ReplaceNumUgol(trb.AXE.NameHar2(), ref nnnn);
                    // Rebuilds NameHar from its first field and the numbered text only, dropping
                    // any further tab-separated fields of the row.
                    trb.AXE.NameHar = trb.AXE.NameHar1() + '\t' + aaa;
                    MLeader mm = null;
                    // The leader starts at the plan point and its second point is offset by +7 in
                    // X and Y. For example, a point at (500, 200) gets its text near (507, 207).
                    acad_Func.acadnet_add_MLeader(aaa + '\n' + NN, new Point3d(PP.x, PP.y, 0), new Point3d(PP.x + 7, PP.y + 7, 0), ref mm, null);
                    acad_Func.add_Ent(mm);
                }

                // Only the last pipe of a route, the one with no next pipe, also has the base
                // point of its axis processed. This keeps a point shared between two neighbouring
                // pipes from being handled twice.
                if (trb.GetNextTrb(1) == null)
                {
                    oldName = trb.AXE.GetBase().NameHar1();
                    hh_FOUND = ss.Find(x => x.Split('\t')[0].Trim().ToUpper() == oldName.Trim().ToUpper());
                    if (hh_FOUND != null)
                    {
                        hh++;
                        trb.AXE.GetBase().NameHar = hh_FOUND;
                        piket PP = trb.AXE.PlanSegment.GetBase();
                        string NN = functions.Trassa_Generate_PiketName(t, PP, null, false);
                        string aaa = ReplaceNumUgol(trb.AXE.GetBase().NameHar2(), ref nnnn);
                        trb.AXE.GetBase().NameHar = trb.AXE.GetBase().NameHar1() + '\t' + aaa;
                        MLeader mm = null;
                        acad_Func.acadnet_add_MLeader(aaa + '\n' + NN, new Point3d(PP.x, PP.y, 0), new Point3d(PP.x + 7, PP.y + 7, 0), ref mm, null);
                        acad_Func.add_Ent(mm);
                    }
                }
            }

            // Only routes that got at least one match are counted and saved. The summary message
            // appears only if at least one route matched.
            if (hh > 0)
            {
                hh_all += hh;
                ttt++;
                t.SaveLocal_Data_Segments(false, false);
            }
        }

        if (ttt > 0) MessageBox.Show("Найдены " + hh_all.ToString() + " описаний точек " + '\n' + "для " + ttt.ToString() + " трасс");
    }

    /// <summary>
    /// Same matching as PSM_COL_GET_NUM, limited to the route selected in the profile window. Any
    /// exception from the call is caught here and shown as an initialisation error.
    /// </summary>
    [CommandMethod("PSM_COL_GET_NUM_TRASSA")]
    public void COMM_DARW_COL_FND_NUMCOL_TRS()
    {
        try
        {
            if (psm_Vars.ActiveTrassa == null)
            {
                MessageBox.Show("Ошибка 7. Трасса не выбрана. " + '\n' + "Запустите ПС Профиль и выберите с списке нужную трассу.");
                return;
            }

            COL_FND_NUMCOL_TRASSA(psm_Vars.ActiveTrassa);
        }
        catch { MessageBox.Show("Ошибка 0. В Инициализации данных");  return; }
    }

    /// <summary>
    /// For each pipe it first resets the start point's and end point's numbers to "!". It then
    /// copies in the text of the first leader whose first readable vertex lies within DopuskPlanLen
    /// of that point. The number goes to the well record when a well is shown there, or to the axis
    /// NameHar otherwise. When atrs is null, all loaded routes are processed.
    /// </summary>
    public void COL_FND_NUMCOL_TRASSA(Trassa atrs)
    {
        try
        {
            var mls = getMLS();
            if (mls == null) return;

            var TRSS = new Trasses();
            if (atrs != null) TRSS.Add(atrs);
            else
                TRSS = (Trasses)(psm_Vars.PrTrasses);

            if (TRSS == null) return;

            // The tolerance is checked separately in X and Y, so the match area is a square around
            // the point. With dcm = 0.5 and a point at (100, 200), a vertex at (100.3, 199.8)
            // matches because 0.3 < 0.5 and 0.2 < 0.5.
            double dcm = psm_Vars.psmSettings.DopuskPlanLen;
            int hhh = 0;
            int mlcount = 0;
            foreach (Trassa Tr in TRSS)
            {
                if (Tr != null)
                {
                    // The possible count is one start point per pipe plus the end point of the
                    // last pipe, so a route of 4 pipes adds 5.
                    mlcount += Tr.Trubs.Count + 1;
                    foreach (Communic trb in Tr.Trubs)
                    {
                        if (trb.AXE == null) continue;
                        piket AXE_PL = trb.AXE.PlanSegment;
                        if (AXE_PL == null) continue;
                        // Resetting before matching leaves "!" on every point that no leader
                        // reaches, so stale numbers from an earlier run do not remain.
                        if (trb.LColVis) trb.dtColLeft.Col_Number = "!";
                        else
                            trb.AXE.NameHar = "!";

                        // The reset is keyed on RColVis and LColVis, while the assignment below is
                        // keyed on IsColVis(true) and IsColVis(false).
                        if (trb.RColVis) trb.dtColRight.Col_Number = "!";
                        else
                            trb.AXE.GetBase().NameHar = "!";
                        foreach (Entity m in mls)
                        {
                            if ((m as MLeader).MText != null)
                            {
                                try
                                {
                                    string ms = (m as MLeader).MText.Text;
                                    Point3d mp = new Point3d(0, 0, 0);
                                    // Only the first matching leader in mls order is used, because
                                    // the loop breaks after it.
                                    if (getPOSML(m as MLeader, ref mp) && Math.Abs(mp.X - AXE_PL.x) < dcm && Math.Abs(mp.Y - AXE_PL.y) < dcm)
                                    {
                                        if (trb.IsColVis(false)) trb.dtColLeft.Col_Number = ms;
                                        else
                                            trb.AXE.NameHar = ms;

                                        hhh++;
                                        break;
                                    }
                                }
                                catch
                                {
                                    // A leader that throws while being read or assigned is
                                    // recoloured with colour 1, and the search moves on to the
                                    // next leader.
                                    acad_Func.SetColor_EntById(((DBObject)m).ObjectId, 1);
                                }
                            }
                        }

                        // The end point is searched only for the last pipe of the route, matching
                        // the extra slot counted in mlcount.
                        if (trb.GetNextTrb(1) == null)
                        {
                            foreach (Entity m in mls)
                            {
                                if ((m as MLeader).MText != null)
                                {
                                    try
                                    {
                                        string ms = (m as MLeader).MText.Text;
                                        Point3d mp = new Point3d(0, 0, 0);
                                        if (getPOSML(m as MLeader, ref mp) && AXE_PL.GetBase() != null && Math.Abs(mp.X - AXE_PL.GetBase().x) < dcm && Math.Abs(mp.Y - AXE_PL.GetBase().y) < dcm)
                                        {
                                            if (trb.IsColVis(true)) trb.dtColRight.Col_Number = ms;
                                            else
                                                trb.AXE.GetBase().NameHar = ms;

                                            hhh++;
                                            break;
                                        }
                                    }
                                    catch
                                    {
                                        acad_Func.SetColor_EntById(((DBObject)m).ObjectId, 1);
                                    }
                                }
                            }
                        }
                    }

                    // Every non-null route is saved here, including one where nothing matched and
                    // only "!" resets were written.
                    Tr.SaveLocal_Data_Segments(false, false);
                }
            }

            // hhh counts both start and end assignments and is compared against mlcount from all
            // routes processed.
            if (hhh > 0)
                MessageBox.Show("Присвоено номеров " + hhh.ToString() + " из " + mlcount.ToString() + " возможных." + '\n' + "Обработано " + mls.Count.ToString() + " мультивыносок.");
            else
                MessageBox.Show("Номера не были присвоены. \n Возможно пр. трасс нет или они не загружены в ПС Профиль");
        }
        catch (System.Exception pa)
        {
            MessageBox.Show("Ошибка 104: Ошибка команды PSM_COL_GET_NUM" + '\n' + pa.Message);
        }
    }

    #endregion

    #region ТАБЛИЦА КОЛОДЦЕВ

    /// <summary>
    /// Opens the well list form without blocking, so the drawing stays usable while it is open.
    /// </summary>
    [CommandMethod("PSM_COL_INFO")]
    public void COMM_DARW_COL_TABL_INFO()
    {
        var a = new FrmListData();
        a.Show();
    }

    /// <summary>
    /// Collects one row per shown well for routes whose network type is in TYPE_NET. The rows are
    /// sorted, a header row is put first, and the result is copied to the clipboard as
    /// CRLF-separated text.
    /// </summary>
    public void COMM_DARW_COL_TABL(string[] TYPE_NET)
    {
        var TRSS = (Trasses)(psm_Vars.PrTrasses);
        if (TRSS == null) return;
        var retData = new List<string>();
        foreach (Trassa t in TRSS)
        {
            if (t == null) continue;
            if (!t.IsNetWorkType(TYPE_NET)) continue;
            GET_COL_INFO(t, ref retData);
        }

        // The sort compares text, not numbers, and each row begins with the X value formatted as
        // "000.00". For example, a row with X 1000.00 sorts before one with X 999.00.
        retData.Sort();
        string n0 = "X" + '\t' + "Y" + '\t' + "№ колодца" + '\t' + "Пикет" + '\t' + "отм. н.тр." + '\t' + "отм. сущ. зем." + '\t' + "гл. от сущ. зем" + '\t' + "отм. пл. зем." + '\t' + "гл. от пл. зем.";
        // The header is inserted after sorting so that it stays on the first line.
        retData.Insert(0, n0);
        string answer_net = "";
        foreach (var s in retData) answer_net = answer_net + s + "\r\n";
        if (answer_net == "") { MessageBox.Show("Нет данных"); return; }
        Clipboard.SetText(answer_net);
        MessageBox.Show("Данные по колодцам в буфере обмена.");
    }

    /// <summary>
    /// Adds a row for the left well of each pipe at its plan point. A right well is added only for
    /// the last pipe and only when the plan segment has a base point, which avoids a duplicate row
    /// where two pipes meet. Rows that come back empty are skipped.
    /// </summary>
    public void GET_COL_INFO(Trassa t, ref List<string> data)
    {
        if (t.Trubs == null) return;
        foreach (Communic c in t.Trubs)
        {
            piket NL = c.AXE.PlanSegment;
            if (NL == null) continue;
            if (c.LColVis)
            {
                var s = get_info_col(c.dtColLeft, c, NL, false);
                if (s != "") data.Add(s);
            }

            if (c.RColVis)
            {
                // The continue is the last step of the iteration, so it only skips the right-well
                // row and nothing else.
                if (c.GetNextTrb(1) != null) continue;
                if (NL.GetBase() == null) continue;
                var s = get_info_col(c.dtColRight, c, NL.GetBase(), true);
                if (s != "") data.Add(s);
            }
        }
    }

    /// <summary>
    /// Scales the axis polyline of every loaded route that has exactly one pipe to the entered
    /// length, about the vertex whose number is entered. A length of zero or less keeps the default
    /// of 1.825.
    /// </summary>
    [CommandMethod("PSM_SET_LEN")]
    public void COMM_POLY_SET_LEN()
    {
        double DDD = 1.825;
        double d = acad_Func.get_num("Укажите нужную длину");
        double ii = acad_Func.get_num("Укажите номер узла базовой точки удлинения(для полилинии)");
        if (d > 0) DDD = d;
        Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        if (doc == null) return;
        if (psm_Vars.PrTrasses == null) return;
        foreach (Trassa t in (Trasses)(psm_Vars.PrTrasses))
        {
            if (t.Trubs.Count != 1) continue;
            Entity en = null;
            acad_Func.get_obj_ByHandle(t.AXE.ID, doc, ref en);
            if (en == null) continue;
            // The scale factor is the wanted length over the current length, so a 3.65 polyline
            // with 1.825 wanted gets 0.5.
            double DD = DDD / ((Polyline)en).Length;
            acad_Func.SetScale_EntById(((DBObject)en).ObjectId, DD, (int)ii);
        }
    }

    /// <summary>
    /// Returns the lowest H1.H among ground records from index 1 onward, skipping index 0, which
    /// get_info_col reads separately. retmin must come in already set, as the callers set it to
    /// double.MaxValue, because it is only lowered. For heights [120.5, 119.8, 120.1] the result is
    /// 119.8. Fewer than two records give false.
    /// </summary>
    public bool getminZemRedCol(DataColdec col, ref double retmin)
    {
        if (col.RZems == null) return false;
        if (col.RZems.Count < 2) return false;
        for (int j = 1; j < col.RZems.Count; j++)
        {
            retmin = Math.Min(col.RZems[j].H1.H, retmin);
        }

        return true;
    }

    /// <summary>
    /// Builds one table row for a well, or an empty string if the pipe height or the first ground
    /// height cannot be parsed. Heights come from the pipe axis for the start well, or from the
    /// axis base for the end well when AsRight is set. Depths are the ground height minus that pipe
    /// height.
    /// </summary>
    public string get_info_col(DataColdec col, Communic trb, piket Ln, bool AsRight)
    {
        string retData = "";
        // The comma is swapped for a dot so that the text can be parsed with InvariantCulture
        // below.
        string t_im = trb.AXE.H1.FH(true, "#.00").Replace(",", ".");
        if (AsRight) t_im = trb.AXE.GetBase().H1.FH(true, "#.00").Replace(",", ".");
        string t1_naz = "0.0";
        string t2_min = "нет данных";
        if (AsRight)
        {
            if (trb.dtColRight != null)
            {
                trb.dtColRight.CalcZem();
                // CalcZem runs before RZems is read, so index 0 holds the freshly calculated value
                // that fills the header's existing-ground column.
                t1_naz = string.Format("{0:000.00}", trb.dtColRight.RZems[0].H1.H);
                double minn = double.MaxValue;
                if (getminZemRedCol(trb.dtColRight, ref minn))
                    t2_min = string.Format("{0:000.00}", minn);
            }
        }
        else
        {
            if (trb.dtColLeft != null)
            {
                trb.dtColLeft.CalcZem();
                t1_naz = string.Format("{0:000.00}", trb.dtColLeft.RZems[0].H1.H);
                double minn = double.MaxValue;
                if (getminZemRedCol(trb.dtColLeft, ref minn))
                    t2_min = string.Format("{0:000.00}", minn);
            }
        }

        // Without a second ground record, the stored selected ground value is used if it is above
        // HErrVAl. For the left side, the L value is tried first and the R value is tried when L
        // is not above it.
        if (t2_min == "нет данных")
        {
            if (!AsRight && trb.L_SelectZemValForColodec > psm_function_system.HErrVAl()) t2_min = string.Format("{0:000.00}", trb.L_SelectZemValForColodec);
            else if (trb.R_SelectZemValForColodec > psm_function_system.HErrVAl()) t2_min = string.Format("{0:000.00}", trb.R_SelectZemValForColodec);
        }

        double t_d_naz = 0, t_d_min = 0, t2n = psm_function_system.HErrVAl(), t2 = t2n;
        // t_im is parsed invariant to match its dot, while t1_naz and t2_min are parsed with the
        // current culture they were formatted in.
        if (double.TryParse(t_im, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out t_d_naz))
            if (double.TryParse(t1_naz, out t_d_min))
            {
                string r2 = "нет данных";
                if (double.TryParse(t2_min, out t2))
                    r2 = string.Format("{0:#.00}", t2 - t_d_naz);
                else
                    t2 = t2n;

                // The columns follow the header in COMM_DARW_COL_TABL. With pipe height "98.40"
                // and ground "100.20", the existing-ground depth is 1.80 as "#.00". A depth under
                // 1 has no leading zero, so 0.5 shows as ".50".
                retData = string.Format("{0:000.00}", Ln.x) + '\t' + string.Format("{0:000.00}", Ln.y) + '\t' + col.Col_Number + '\t' + Ln.Name + '\t'
                + t_im + '\t' + t1_naz + '\t' + string.Format("{0:#.00}", t_d_min - t_d_naz) + '\t' + t2_min + '\t' + r2;
            }

        return retData;
    }

    #endregion

    /// <summary>
    /// Makes copies of the selected lines, polylines, texts, MTexts, circles, ellipses and block
    /// references with X multiplied by the factor and Y unchanged. Other entity types are not
    /// copied. The copies are then moved so that the lower-left corner of the selection's range
    /// lands on the picked point. Any exception ends the command with no message.
    /// </summary>
    [CommandMethod("PSM_STRETCH_X")]
    public void COMM_MOVE_STRAECH()
    {
        Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        Editor ed = doc.Editor;
        PromptSelectionResult PEnties = ed.GetSelection();
        double kof = acad_Func.get_num("Укажите коэффициент растягивания");
        // A factor of exactly 1 would only make unchanged copies, so the command stops before
        // asking for a point.
        if (kof == 1) return;
        Point3d toPnt = new Point3d(0, 0, 0);
        if (!acad_Func.get_pnt("Укажите точку вставки", ref toPnt)) return;
        var result = new List<Entity>();
        try
        {
            // The range is taken from the original selection before any copy exists. It is the
            // reference that the offset below is measured from.
            var ext = psm_ovs.getRange(PEnties.Value.GetObjectIds(), doc);

            foreach (var item in PEnties.Value.GetObjectIds())
            {
                Entity x_Ent = null;
                acad_Func.get_obj_ByID(item, doc, ref x_Ent);
                if (x_Ent == null) continue;
                // Each type check is a separate if, so an entity is cloned once for each check it
                // passes.
                if (x_Ent is Line)
                {
                    Line slin1 = (Line)((RXObject)x_Ent).Clone();
                    slin1.StartPoint = new Point3d(slin1.StartPoint.X * kof, slin1.StartPoint.Y, slin1.StartPoint.Z);
                    slin1.EndPoint = new Point3d(slin1.EndPoint.X * kof, slin1.EndPoint.Y, slin1.EndPoint.Z);
                    result.Add(slin1);
                }

                // Only vertex positions are changed; bulges and widths are copied as they are.
                if (x_Ent is Polyline)
                {
                    Polyline pol22 = (Polyline)((RXObject)x_Ent).Clone();
                    for (int i = 0; i < pol22.NumberOfVertices; i++)
                    {
                        pol22.SetPointAt(i, new Point2d(pol22.GetPoint2dAt(i).X * kof, pol22.GetPoint2dAt(i).Y));
                    }

                    result.Add(pol22);
                }

                // Texts, circles, ellipses and blocks only have their anchor point moved, so their
                // size and radius stay the same. The anchor's Z is set to 0.
                if (x_Ent is DBText)
                {
                    DBText slin1 = (DBText)((RXObject)x_Ent).Clone();
                    slin1.Position = new Point3d(slin1.Position.X * kof, slin1.Position.Y, 0);
                    result.Add(slin1);
                }

                if (x_Ent is MText)
                {
                    MText slin1 = (MText)((RXObject)x_Ent).Clone();
                    slin1.Location = new Point3d(slin1.Location.X * kof, slin1.Location.Y, 0);
                    result.Add(slin1);
                }

                if (x_Ent is Circle)
                {
                    Circle slin1 = (Circle)((RXObject)x_Ent).Clone();
                    slin1.Center = new Point3d(slin1.Center.X * kof, slin1.Center.Y, 0);
                    result.Add(slin1);
                }

                if (x_Ent is Ellipse)
                {
                    Ellipse slin1 = (Ellipse)((RXObject)x_Ent).Clone();
                    slin1.Center = new Point3d(slin1.Center.X * kof, slin1.Center.Y, 0);
                    result.Add(slin1);
                }

                if (x_Ent is BlockReference)
                {
                    BlockReference slin1 = (BlockReference)((RXObject)x_Ent).Clone();
                    slin1.Position = new Point3d(slin1.Position.X * kof, slin1.Position.Y,0);
                    result.Add(slin1);
                }
            }

            // The clones are added to the drawing first, because Move works on ObjectIds that
            // exist only after they are added.
            var pids = new List<ObjectId>();
            acad_Func.add_Ents_ids(result, ref pids);
            foreach (var item in pids)
            {
                Entity x_Ent = null;
                acad_Func.get_obj_ByID(item, doc, ref x_Ent);
                if (x_Ent == null) continue;
                var ext2 = x_Ent.GeometricExtents;
                // The offset uses the extents of the originals, their X multiplied by the factor as
                // the copies were, so every copy moves by the same vector.
                var mv = new Point3d(toPnt.X - ext.MinPoint.X * kof, toPnt.Y - ext.MinPoint.Y,0);
                acad_Func.Move(item, mv);
            }
        }
        catch
        {
        }
    }
}
