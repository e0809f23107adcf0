/*
 * Turns drawing text into plain strings and uses them to match pipe-network structures with their
 * labels and to mark pipe crossings on profile views. MText is split into fragments through a
 * callback that writes into the shared fields OldLoc, GetMLinesUP and GetMLinesNorm. get_Mtext
 * resets those fields before each explode, so its results are valid only until the next call. The
 * crossing command reads each leader's first vertex, ground elevation and station on every
 * alignment it lies on. From those it builds lines, rotated text, ellipses and markers in each
 * profile view, then adds them to the drawing in one batch.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;


using acicadNT = Autodesk.Civil.DatabaseServices.Network;
using acicadSYS = Autodesk.AutoCAD.Internal;

using acicadAplServ = Autodesk.AutoCAD.ApplicationServices;
using acicadEd = Autodesk.AutoCAD.EditorInput;
using accadAEC = Autodesk.AutoCAD.Internal;

using acaddbDbServ = Autodesk.AutoCAD.DatabaseServices;
using acadnetRunT = Autodesk.AutoCAD.Runtime;
using acicadCivlT = Autodesk.Civil.ApplicationServices;

using acaddbGeom = Autodesk.AutoCAD.Geometry;

using acadecommand = Autodesk.AutoCAD.EditorInput;

using civ3D = Autodesk.Civil.DatabaseServices;

using obmevel.psm_knl;
using psm_atm.obmevel;
using Autodesk.Aec;

namespace renrolia
{
    public partial class acad_commands
    {
        /// <summary>
        /// Called by ExplodeFragments once per fragment; it always returns Continue, so one bad
        /// fragment is swallowed by the catch and never stops the walk.
        /// </summary>
        public acaddbDbServ.MTextFragmentCallbackStatus
acadnet_primitive_GetMtextLines(Autodesk.AutoCAD.DatabaseServices.MTextFragment Param, Object myData)
        {
            try
            {
                string str = Param.Text;
                Autodesk.AutoCAD.Geometry.Point3d Poin = Param.Location;
                bool stackTop = Param.StackTop;//верхняя фракция
                bool stackBottom = Param.StackBottom;//нижняя фракция

                // The upper part of a stacked fraction is wrapped in carets so the joined string
                // still shows where it was.
                if (stackTop == true)
                {
                    str = "^" + str + "^";
                }

                // Only ordinary, unstacked fragments drive line detection; fraction parts would
                // otherwise shift OldLoc up and down inside one line.
                if (stackTop == false && stackBottom == false)
                {
                    if (OldLoc == null) OldLoc = new psm_Kernel.piket(Param.Location.X, Param.Location.Y);
                    // A fragment lower than the previous one starts a new text line, so it is
                    // prefixed with a newline; on the first fragment OldLoc was just set to this
                    // point and nothing is added.
                    if (Poin.Y < OldLoc.y) str = '\n' + str;
                    OldLoc = new psm_Kernel.piket(Poin.X, Poin.Y);
                }

                // A stack top goes into both lists; a stack bottom only into GetMLinesNorm, which
                // therefore holds the full text in order.
                if (stackTop == true) GetMLinesUP.Add(str);
                GetMLinesNorm.Add(str);
            }
            catch { }

            return acaddbDbServ.MTextFragmentCallbackStatus.Continue;
        }

        /// <summary>
        /// Count -1 joins every fragment. A positive Count joins the first Count-1 fragments, and
        /// returns an empty string when there are fewer than Count fragments.
        /// </summary>
        public string get_Mtext(acaddbDbServ.MText ObjMT,int Count,  ref List<String> UpStr, ref List<String> NormStr)
        {
            // The shared lists and OldLoc must be reset before exploding, or fragments and line
            // positions from the previous MText would leak into this result.
            GetMLinesNorm.Clear();
            GetMLinesUP.Clear();
            OldLoc = null;
            ObjMT.ExplodeFragments(new acaddbDbServ.MTextFragmentCallback(this.acadnet_primitive_GetMtextLines));

            // The caller receives the shared field lists themselves, so the next get_Mtext call
            // clears what UpStr and NormStr hold.
            UpStr = GetMLinesUP;
            NormStr = GetMLinesNorm;
            String resStr = "";

            if (GetMLinesNorm != null)
            {
                // For example, fragments "K", "1", "5" with Count -1 give "K15"; with Count 3 they
                // give "K1".
                if (Count == -1)
                {
                    for (int i = 0; i < GetMLinesNorm.Count; i++)
                        resStr += GetMLinesNorm[i];
                }
                else
                {
                    if (GetMLinesNorm.Count >= Count)
                    {
                        for (int i = 0; i < Count - 1; i++)
                            resStr += GetMLinesNorm[i];
                    }
                }
            }

            return resStr;
        }

        /// <summary>
        /// Asks for one structure, then for texts, and shows the matching label or an empty box
        /// when none matches or the lookup throws.
        /// </summary>
        [acadnetRunT.CommandMethod("PSM_CIVIL_FIND_METKA")]
        public void COMM_CIVIL_COL_FIND_METKA()
        {
            bool flagOk = false;

            acaddbDbServ.Entity col = null;

            acad_Func.get_ent("Укажите колодец", out flagOk, out col);
            if (flagOk == false) return;

            if (!(col is civ3D.Structure)) return;
            civ3D.Structure objcol = col as civ3D.Structure;


            string findTxt = "";

            try
            {
                List<acaddbDbServ.Entity> resTxts = comm_get_ents_ByLayer("Укажите текст");
                findTxt = find_col_metka(objcol, resTxts);
            }
            catch { }

            System.Windows.Forms.MessageBox.Show(findTxt);
        }

        /// <summary>
        /// Returns the first text whose normalized content contains the normalized structure name,
        /// comparing in upper case; an empty string means no match. Entities other than MText
        /// are skipped.
        /// </summary>
        public string find_col_metka(civ3D.Structure col, List<acaddbDbServ.Entity> txts)
        {
            foreach (acaddbDbServ.Entity ent in txts)
            {
                List<String> upStr = null;
                List<String> normStr = null;

                // The structure name is normalized once per text entity; it does not depend on
                // ent.
                string colName = NormTxt(col.Name,'-').ToUpper();
                if (!(ent is acaddbDbServ.MText)) continue;
                string txtMtext = this.get_Mtext(ent as acaddbDbServ.MText, -1, ref upStr, ref normStr);
                string normcolname = NormTxt(txtMtext,'-').ToUpper();

                if (normcolname.IndexOf(colName) != -1)
                {
                    // The normalized, upper-case text is returned, not the MText's original
                    // contents.
                    return normcolname;
                }
            }
            return "";
        }

        /// <summary>
        /// Marks every structure from get_colodecs whose name appears in no selected MText. The
        /// check is a plain upper-case substring test without NormTxt, unlike find_col_metka. Each
        /// structure explodes every MText again.
        /// </summary>
        [acadnetRunT.CommandMethod("PSM_CIVIL_COL_AUDIT_NUMS")]
        public void COMM_CIVIL_COL_CONTROL_NAME()
        {
            List<civ3D.Structure> result = get_colodecs();
            List<acaddbDbServ.Entity> resTxts = comm_get_ents_ByLayer("Укажите текст");

            if (result == null) return;
            
            bool fg=false;
            foreach (civ3D.Structure col in result)
            {
                fg = false;
                foreach (acaddbDbServ.Entity ent in resTxts)
                {
                    if (ent is acaddbDbServ.MText)
                    {
                        List<String> upStr = null;
                        List<String> normStr = null;
                        String resStr = this.get_Mtext(ent as acaddbDbServ.MText, -1, ref upStr, ref normStr);
                        if (resStr.ToUpper().IndexOf(col.Name.ToUpper()) != -1)
                        {
                            fg = true;break;
                        }
                    }
                }

                // A radius-1 circle at the structure position flags the unlabeled structure.
                if (fg == false)
                {
                    acaddbDbServ.Circle newcircle = new acaddbDbServ.Circle();
                    newcircle.Center = col.Position;
                    newcircle.Radius = 1.0;
                    // The layer name pairs network and structure, e.g. "Net1@K15", so each flagged
                    // structure lands on its own layer.
                    newcircle.Layer = acadnet_Add_laeyer(col.NetworkName+'@'+col.Name);
                    acad_Func.add_Ent(newcircle);
                }
            }
        }

        /// <summary>
        /// Returns the first block reference whose name equals name, ignoring case and surrounding
        /// spaces, or null when none does.
        /// </summary>
        public acaddbDbServ.BlockReference findBlockSkva(string name, ref List<acaddbDbServ.Entity> blks)
        {
            foreach (acaddbDbServ.Entity ent in blks)
                if (ent is acaddbDbServ.BlockReference)
                {
                    if ((ent as acaddbDbServ.BlockReference).Name.ToUpper().Trim() == name.ToUpper().Trim())
                        return ent as acaddbDbServ.BlockReference;
                }
            return null;
        }

        /// <summary>
        /// Copies the single block into a new drawing built from the template under
        /// psm_folders.WORK.
        /// </summary>
        public void GenerDWGFile(string folder, string Fn, ref acaddbDbServ.BlockReference blk)
        {
            string scrdwg = psm_folders.WORK + "\\SKVA\\шаблон.dwg";
            if (!Directory.Exists(folder)) Directory.CreateDirectory(folder);
            if (Directory.Exists(folder))
            {
                List<acaddbDbServ.Entity> ents = new List<acaddbDbServ.Entity>();
                ents.Add(blk);
                // The target path is folder and Fn joined without a separator, so folder must end
                // with one or Fn must start with one.
                acad_Func.add_ents_to_file(ref ents, scrdwg, folder + Fn);
            }
        }

        /// <summary>
        /// Finds the DBText whose insertion point is nearest in plan to Col_pos, stores its text in
        /// MinNameSkava and draws a red line from Col_pos to it.
        /// </summary>
        public void findSkvaName(List<acaddbDbServ.Entity> txts, acaddbGeom.Point2d Col_pos, ref string MinNameSkava)
        {
            double mindist = Double.MaxValue;
            acaddbGeom.Point3d nearpoint = new acaddbGeom.Point3d(0, 0, 0);

            foreach (acaddbDbServ.Entity ent in txts)
            {
                if (ent is acaddbDbServ.DBText)
                {
                    acaddbDbServ.DBText dbtxt = ent as acaddbDbServ.DBText;
                    acaddbGeom.Point2d testpnt = new acaddbGeom.Point2d(dbtxt.Position.X, dbtxt.Position.Y);
                    {
                        // Strict less-than keeps the first of several equally near texts.
                        if (testpnt.GetDistanceTo(Col_pos) < mindist)
                        {
                            mindist = testpnt.GetDistanceTo(Col_pos);
                            MinNameSkava = dbtxt.TextString;
                            nearpoint = dbtxt.Position;
                        }
                    }
                }
            }

            // When txts holds no DBText, nearpoint stays at the origin and MinNameSkava is left
            // unchanged.
            acaddbDbServ.Line ln = new acaddbDbServ.Line(Pnt2dToPnt3d(Col_pos), nearpoint);
            ln.ColorIndex = 1;
            acad_Func.add_Ent(ln);
        }

        /// <summary>
        /// Parsing follows the current culture; findDia calls it with single characters, where
        /// digits pass and letters fail.
        /// </summary>
        public static bool IsNumeric(string s)
        {
            double d;
            return System.Double.TryParse(s, out d);
        }

        /// <summary>
        /// Reads, from "D=" on, the digits after the first "=" that is followed by a number,
        /// ignoring spaces and case; "Ø D = 160 мм" gives 160. When there is no "D=" or no digits,
        /// it returns 200.
        /// </summary>
        public int findDia(string txt)
        {
            // Removing spaces first lets "D = 160" match "D=" just like "D=160".
            txt = txt.ToUpper().Replace(" ", "");

            string strT1 = "D=";

            if (txt.IndexOf(strT1) == -1) return 200;

            // parts[0] is "D" itself; each later part is text that follows an "=".
            string[] parts = txt.Substring(txt.IndexOf(strT1)).Split('=');

            string resTemp = "";
            // An empty digit run makes Convert.ToInt32("") throw, the catch skips to the next
            // part, and if no part yields digits the fallback 200 is returned.
            for (int i = 1; i < parts.Length; i++)
            {
                try
                {
                    string part = parts[i];
                    for (int j = 0; j < part.Length; j++)
                    {
                        char ch = part[j];
                        if (IsNumeric(ch.ToString()) == false) break;
                        resTemp += ch;
                    }

                    return Convert.ToInt32(resTemp);
                }
                catch { }
            }
            return 200;
        }

        /// <summary>
        /// Repeats until a pick fails or a non-leader is picked, showing each leader's text and the
        /// diameter findDia reads from it.
        /// </summary>
        [acadnetRunT.CommandMethod("PSM_FIND_DIA")]
        public void COMM_TEST_DIA()
        {
            while (true)
            {
                bool flagOk = false;

                acaddbDbServ.Entity seclider = null;

                acad_Func.get_ent("Укажите выноску", out flagOk, out seclider);
                if (flagOk == false) return;

                if (!(seclider is acaddbDbServ.MLeader)) return;
                acaddbDbServ.MLeader newSecLider = seclider as acaddbDbServ.MLeader;
                string str = newSecLider.MText.Text;
                System.Windows.Forms.MessageBox.Show(str + '\n' + this.findDia(str).ToString());
            }
        }

        /// <summary>
        /// True when the text contains "БД", "ДЕМ" or "Б.Д" in any case; the crossing command then
        /// draws a cross below the pipe.
        /// </summary>
        public bool isBD(string txt)
        {
            return txt.ToUpper().IndexOf("БД") != -1 || txt.ToUpper().IndexOf("ДЕМ") != -1 || txt.ToUpper().IndexOf("Б.Д") != -1;
        }

        /// <summary>
        /// Asks for the existing ground surface, a template text and one sample leader. Then it
        /// processes every leader of the same kind on the sample's layer.
        /// </summary>
        [acadnetRunT.CommandMethod("PSM_CIVIL_PERES")]
        public void COMM_CIVIL_PERES()
        {
            bool flagOk = false;

            acaddbDbServ.Entity surf = null;

            acad_Func.get_ent("Укажите сущ. поверхность земли", out flagOk, out surf);
            if (flagOk == false) return;
            if (!(surf is civ3D.Surface)) return;

            List<acaddbDbServ.Entity> resOutput1 = new List<acaddbDbServ.Entity>();
            civ3D.Surface SurfaceElevation = surf as civ3D.Surface;

            bool flagOk2 = false;

            acaddbDbServ.Entity dbSh = null;

            acad_Func.get_ent("Укажите элемент шаблона текста",out flagOk2, out dbSh);
            if (flagOk2 == false) return;
            if (!(dbSh is acaddbDbServ.DBText)) return;
            // The template is cloned only to borrow its height and text style for the labels.
            acaddbDbServ.DBText newDB = (dbSh as acaddbDbServ.DBText).Clone() as acaddbDbServ.DBText;


            bool flagOk1 = false;

            acaddbDbServ.Entity seclider = null;

            acad_Func.get_ent("Укажите выноску", out flagOk1, out seclider);
            if (flagOk1 == false) return;
            if (!(seclider is acaddbDbServ.MLeader)) return;
            //селекция выноску

            string baseLayer = seclider.Layer;

            // Selection is by DXF name and the sample's layer, so leaders on other layers are
            // ignored.
            List<acaddbDbServ.Entity> secliders = psm_select((seclider.GetRXClass().DxfName).ToUpper(), baseLayer);
            if (secliders == null) return;
            List<acaddbDbServ.Entity> output = new List<acaddbDbServ.Entity>();

            int count = 0;
            // The loop casts every selected entity to MLeader.
            foreach (acaddbDbServ.MLeader mleader in secliders)
            {
                double X = 0; double Y = 0;
                try
                {
                    // The crossing is taken at the first vertex of the first leader line; a leader
                    // without one shows its text and is skipped.
                    X = mleader.GetVertex(0, 0).X;
                    Y = mleader.GetVertex(0, 0).Y;
                }
                catch
                {
                    System.Windows.Forms.MessageBox.Show(mleader.MText.Text);
                    continue;
                }
                acaddbGeom.Point3d Pnt0 = new acaddbGeom.Point3d(X, Y, 0);

                double Elevation = 135;
                // The ground elevation at that plan point comes from the surface; the initial 135
                // is overwritten by the out parameter.
                getH_formSurface(out Elevation, SurfaceElevation, X, Y);

                string voot = mleader.MText.Text;
                // An empty leader text skips the point, but it still counts in the total shown at
                // the end.
                if (voot == "") continue;

                acicadAplServ.Document doc = acicadAplServ.Core.Application.DocumentManager.MdiActiveDocument;
                acaddbDbServ.Database db = doc.Database;
                acicadCivlT.CivilDocument civDoc = acicadCivlT.CivilDocument.GetCivilDocument(db);

                acaddbDbServ.ObjectIdCollection ids = civDoc.GetAlignmentIds();

                using (acaddbDbServ.Transaction myT = db.TransactionManager.StartTransaction())
                {

                    foreach (acaddbDbServ.ObjectId id in ids)
                    {
                        civ3D.Alignment align = myT.GetObject(id, acaddbDbServ.OpenMode.ForRead) as civ3D.Alignment;

                        double dist = -1;
                        try
                        {
                            // GetDistAtPoint throws for points the alignment cannot project,
                            // leaving dist at -1 so that alignment is skipped.
                            dist = align.GetDistAtPoint(Pnt0);
                        }
                        catch { }
                        if (dist >= 0)
                        {
                            acaddbDbServ.ObjectIdCollection profileViewIds = align.GetProfileViewIds();

                            foreach (acaddbDbServ.ObjectId id1 in profileViewIds)
                            {
                                civ3D.ProfileView pv = myT.GetObject(id1, acaddbDbServ.OpenMode.ForRead) as civ3D.ProfileView;
                                if (pv != null)
                                {
                                    try
                                    {
                                        double dEl = Elevation;
                                        // Cable, telephone and communication texts ("КАБЕЛ",
                                        // "ТЕЛЕФ", "СВЯЗ") are placed 0.7 below ground and later
                                        // drawn as a bar with the elevation in the label; other
                                        // pipes get an ellipse.
                                        bool flAdress = (mleader.MText.Text.ToUpper().IndexOf("КАБЕЛ") != -1 || mleader.MText.Text.ToUpper().IndexOf("ТЕЛЕФ") != -1 || mleader.MText.Text.ToUpper().IndexOf("СВЯЗ") != -1);
                                        if (flAdress) dEl -= 0.7;

                                        double outX = 0; double outY = 0;
                                        // Converts station and elevation into drawing coordinates
                                        // inside this profile view; outX and outY are the crossing
                                        // point.
                                        pv.FindXYAtStationAndElevation(dist, dEl, ref outX, ref outY);

                                        double MAxDeltH = 2.3;
                                        double delTminy = 0.1;

                                        acaddbDbServ.Line Vline = new acaddbDbServ.Line();
                                        // A vertical tick 2.3 units high rises from the view's
                                        // base point level at the crossing station.
                                        Vline.StartPoint = new acaddbGeom.Point3d(outX, pv.Location.Y + MAxDeltH, 0);
                                        Vline.EndPoint = new acaddbGeom.Point3d(outX, pv.Location.Y, 0);
                                        Vline.ColorIndex = mleader.ColorIndex;
                                        output.Add(Vline);

                                        acaddbDbServ.DBText dbText1 = new acaddbDbServ.DBText();
                                        acaddbDbServ.Extents3d ext3d = new acaddbDbServ.Extents3d();
                                        bool flRes = false;

                                        try
                                        {
                                            dbText1.Height = newDB.Height;
                                            // The label starts 0.1 above the tick and is rotated
                                            // 90 degrees so it reads upward.
                                            dbText1.Position = new acaddbGeom.Point3d(outX, pv.Location.Y + MAxDeltH + delTminy, 0);
                                            dbText1.Rotation = 1.5707963267948966; //Math.PI / 2;
                                            dbText1.TextString = mleader.MText.Text;

                                            // For an address line the elevation is appended with
                                            // two decimals, e.g. 134.3 becomes "134.30".
                                            if (flAdress) dbText1.TextString += " " + String.Format("{0:000.00}", dEl);
                                            dbText1.VerticalMode = acaddbDbServ.TextVerticalMode.TextVerticalMid;
                                            dbText1.AlignmentPoint = dbText1.Position;
                                            dbText1.ColorIndex = mleader.ColorIndex;
                                            dbText1.TextStyleId = newDB.TextStyleId;
                                            // A clone goes to the batch on baseLayer, while
                                            // dbText1 itself is added at once on the leader's
                                            // layer.
                                            output.Add(dbText1.Clone() as acaddbDbServ.Entity);

                                            acaddbDbServ.ObjectId newid = new acaddbDbServ.ObjectId();
                                            dbText1.Layer = mleader.Layer;
                                            // The text is added to the drawing and read back by id
                                            // so that its GeometricExtents can be taken; if any
                                            // step throws, flRes stays false and nothing more is
                                            // drawn for this view.
                                            acad_Func.add_EntID(dbText1, ref newid);

                                            dbText1 = acad_Func.get_entByID(newid) as acaddbDbServ.DBText;
                                            ext3d = dbText1.GeometricExtents;
                                            flRes = true;
                                        }
                                        catch { }

                                        if (flRes == true)
                                        {
                                            acaddbDbServ.Line Vline1 = new acaddbDbServ.Line();
                                            Vline1.StartPoint = new acaddbGeom.Point3d(outX, outY, 0);
                                            // The second vertical line runs from the crossing
                                            // point up to 0.1 above the top of the placed text.
                                            Vline1.EndPoint = new acaddbGeom.Point3d(outX, ext3d.MaxPoint.Y + delTminy, 0);
                                            Vline1.ColorIndex = mleader.ColorIndex;
                                            output.Add(Vline1);
                                            // count grows once per profile view drawn, so one
                                            // leader on several alignments or views counts several
                                            // times.
                                            count++;

                                            // A clone of each drawn leader is collected for the
                                            // baseLayer+"_1" layer.
                                            acaddbDbServ.MLeader newSecLider = mleader.Clone() as acaddbDbServ.MLeader;
                                            resOutput1.Add(newSecLider);

                                            if (flAdress == true)
                                            {
                                                // Address lines get a red horizontal bar 2.5 units
                                                // wide centered on the crossing point.
                                                acaddbDbServ.Line SkobkaL = new acaddbDbServ.Line();
                                                SkobkaL.StartPoint = new acaddbGeom.Point3d(outX - 1.25, outY, 0); ;
                                                SkobkaL.EndPoint = new acaddbGeom.Point3d(outX + 1.25, outY, 0); ;
                                                SkobkaL.ColorIndex = 1;
                                                output.Add(SkobkaL);
                                            }
                                            else
                                            {
                                                // findDia returns millimetres, so e.g. 160 becomes
                                                // 0.16; without a "D=" it uses 200, i.e. 0.2.
                                                double dia = this.findDia(mleader.MText.Text) / 1000.0;
                                                // The vertical half-axis is five times the radius:
                                                // 0.16 gives 0.08 times 5 = 0.4. The center is
                                                // raised by that amount so the ellipse's bottom
                                                // touches the crossing point.
                                                double y = (dia / 2) * 5;

                                                acaddbGeom.Vector3d majaxis = new acaddbGeom.Vector3d(0, y, 0);
                                                acaddbGeom.Point3d pnt3dS = new acaddbGeom.Point3d(outX, outY + y, 0);

                                                acaddbGeom.Vector3d normal = acaddbGeom.Vector3d.ZAxis.RotateBy(0, acaddbGeom.Vector3d.XAxis);

                                                acaddbDbServ.Ellipse elips = new acaddbDbServ.Ellipse();
                                                elips.LineWeight = acaddbDbServ.LineWeight.LineWeight015;
                                                // Rotating ZAxis by 0 leaves it unchanged, so the
                                                // ellipse lies in the XY plane. The major axis is
                                                // vertical, and the 0.2 ratio makes the horizontal
                                                // half-axis 0.08 for the 0.4 example.
                                                elips.Set(pnt3dS, normal, majaxis, 0.2, 0, 0);
                                                elips.ColorIndex = mleader.ColorIndex;
                                                output.Add(elips);
                                            }

                                            if (this.isBD(mleader.MText.Text) == true)
                                            {
                                                double Plen = 2.5;
                                                // The cross for "БД"-type pipes is centered 2.5
                                                // units below the crossing point.
                                                acaddbGeom.Point3d Pnt0SkobkaBD = new acaddbGeom.Point3d(outX, outY - Plen, 0);

                                                double dPart = 1.25;

                                                // Each arm runs 1.25 units to either side, forming a
                                                // red X 2.5 units wide and high.
                                                acaddbGeom.Point3d Skob1_1 = new acaddbGeom.Point3d(outX - dPart, Pnt0SkobkaBD.Y - dPart, 0);
                                                acaddbGeom.Point3d Skob1_2 = new acaddbGeom.Point3d(outX + dPart, Pnt0SkobkaBD.Y + dPart, 0);
                                                acaddbDbServ.Line lineDB = new acaddbDbServ.Line(Skob1_1, Skob1_2);
                                                lineDB.ColorIndex = 1;
                                                output.Add(lineDB);

                                                acaddbGeom.Point3d Skob2_1 = new acaddbGeom.Point3d(outX - dPart, Pnt0SkobkaBD.Y + dPart, 0);
                                                acaddbGeom.Point3d Skob2_2 = new acaddbGeom.Point3d(outX + dPart, Pnt0SkobkaBD.Y - dPart, 0);
                                                acaddbDbServ.Line lineDB1 = new acaddbDbServ.Line(Skob2_1, Skob2_2);
                                                lineDB1.ColorIndex = 1;
                                                output.Add(lineDB1);
                                            }
                                            //linija ot vinoski do verx plint
                                            acaddbDbServ.Line Vline2 = new acaddbDbServ.Line(new acaddbGeom.Point3d(X, Y, 0), new acaddbGeom.Point3d(outX, outY, 0));
                                            // This line joins the leader's plan vertex to its
                                            // crossing point in the profile view.
                                            output.Add(Vline2);
                                        }

                                    }
                                    catch { }
                                }
                            }
                        }
                    }
                }
            }

            // All new geometry is added in one batch on the sample leader's layer, and the leader
            // clones on a layer with "_1" appended.
            if (output.Count > 0) acad_Func.add_Ents(output, baseLayer);
            if (resOutput1.Count() > 0) acad_Func.add_Ents(resOutput1, baseLayer+"_1");

            // Reports how many profile placements were drawn against how many leaders were
            // selected.
            System.Windows.Forms.MessageBox.Show("Расставлено пересечек на профилях: " + count + " шт." +
                '\n' + "Всего мест пересечения: " + secliders.Count);
            return;
        }
    }
}
