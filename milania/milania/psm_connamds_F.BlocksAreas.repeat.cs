/*
 * Provides drawing commands that explode marked blocks, recolour circles that hold hatches or line
 * pairs, total floor areas of building sections inside site contours, record a chain of keyword
 * choices as text, and scale or lengthen picked entities. Each command gathers entities by user
 * selection or by layer or type queries, then writes results back through milevo.acad_Func helpers
 * such as add_Ent, SetColor_ByID and SetScale_EntById. The two area commands share
 * point_InPolygone, which converts a polyline into a piket chain through
 * acadnet_primitive_LoadCoordPolyLine2D and tests a point against it. get_attr_byName supplies the
 * floor count that PSM_GET_AREA reads from block attributes.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Microsoft.Win32;

using AcadDB = Autodesk.AutoCAD.DatabaseServices;
using AcadAp = Autodesk.AutoCAD.ApplicationServices.Application;
using AcadGe = Autodesk.AutoCAD.Geometry;
using AcadRun = Autodesk.AutoCAD.Runtime;
using AcadED = Autodesk.AutoCAD.EditorInput;

using System.Windows;


using obmevel.psm_knl;
using obmevel.pcad_comm;
using System.Windows.Forms;

namespace milania
{
    public partial class psm_connamds_F
    {
        //PSM_BLK_EXPLODE
        [CommandMethod("PSM_BLK_EXPLODE")]
        public void COMM_EXPLODE_INSERT()
        {
            // The command passes true so that a summary message box is shown; other callers can
            // pass false to explode without any message.
            EXPLODE_INSERT(true);
        }
        public void EXPLODE_INSERT(bool flmsg)
        {
            List<Entity> ents = new List<Entity>();

            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = AcadDB.HostApplicationServices.WorkingDatabase;
            List<Entity> exEnts = new List<Entity>();
            List<Entity> exEnts_del = new List<Entity>();


            // Model space is only read inside this transaction, and the exploded pieces and
            // originals are collected in lists; adding and deleting happen after the commit
            // through the helper calls below.
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                BlockTableRecord btr = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                foreach (ObjectId id in btr)
                {
                    Entity ent = (Entity)tr.GetObject(id, OpenMode.ForRead);
                    if (ent is AcadDB.BlockReference)
                    {
                        string blkName = ((BlockReference)ent as AcadDB.BlockReference).Name.ToUpper();
                        // The name is upper-cased first, so a block whose name contains MSDELEM or
                        // DIMTXT in any letter case qualifies; the match is on a substring
                        // anywhere in the name.
                        if (blkName.IndexOf("MSDELEM") != -1 || blkName.IndexOf("DIMTXT") != -1)
                        {
                            DBObjectCollection collection = new DBObjectCollection();
                            // Explode fills the collection with new entities that are not yet in
                            // the database, so they are kept for the later add_Ents call while the
                            // block reference itself is queued for deletion.
                            ent.Explode(collection);

                            foreach (Entity exEnt in collection)
                            {
                                exEnts.Add(exEnt);
                            }
                            exEnts_del.Add(ent);
                        }                       
                    }
                }
                tr.Commit();
            }

            // New pieces are added before the originals are deleted, so each exploded block is
            // replaced in one pass; both counts in the message come from these two lists.
            milevo.acad_Func.add_Ents(exEnts);
            foreach (Entity ent in exEnts_del)
            {
                milevo.acad_Func.delete_EntById(ent.ObjectId);
            }

            if (flmsg)
            {
                System.Windows.Forms.MessageBox.Show("Добавлено: " + exEnts.Count + " элементов"
                + '\n' + "Удалено: " + exEnts_del.Count + " вставок блоков");
            }
            
        }


        


        /// <summary>
        /// Recolours each picked circle, and the first picked hatch whose centre lies inside it, to
        /// colour index 30.
        /// </summary>
        [CommandMethod("PSM_OPTIMA_HATH")]
        public void acad_comm_hh_optimize()
        {
            List<Entity> ents_krug = get_user_ents("Выберите окружность");
            List<Entity> ents_shtr = get_user_ents("Выберите штриховку");
            

            if (ents_shtr == null) { return; }
            if (ents_krug == null) { return; }

            // Only the first entity of each selection is type-checked; a mixed selection that
            // starts with the right type still runs the loops below.
            if (!(ents_shtr[0] is Hatch)) { return; }
            if (!(ents_krug[0] is Circle)) { return; }


            Point3d center;

            foreach (Entity ent_cr in ents_krug)
            {
                foreach(Entity ent_ht in ents_shtr)
                {
                    // The hatch centre comes from get_ent_center and the inside test is left to
                    // PntInRound, which receives the circle.
                    center = milevo.acad_Func.get_ent_center(ent_ht);
                    if (PntInRound(center, ent_cr as Circle))
                    {
                        milevo.acad_Func.SetColor_ByID(ent_cr.ObjectId, 30);
                        milevo.acad_Func.SetColor_ByID(ent_ht.ObjectId, 30);
                        // The break stops at the first matching hatch, so each circle recolours at
                        // most one hatch, although a hatch can be matched by several circles.
                        break;
                    }
                }

            }


        }

        /// <summary>
        /// Looks for pairs of picked lines whose start points lie less than 10 drawing units apart
        /// and, for each pair that IsShod accepts with a picked circle, colours both lines with
        /// index 1 and that circle with index 3.
        /// </summary>
        [CommandMethod("PSM_OPTIMA_LINE")]
        public void acad_comm_ograda_optimize()
        {
            List<Entity> ents_lines = get_user_ents("Выберите отрезок");
            List<Entity> ents_krug = get_user_ents("Выберите окружность");

            if (ents_lines == null) { return; }
            if (ents_krug == null) { return; }

            if (!(ents_lines[0] is Line)) { return; }
            if (!(ents_krug[0] is Circle)) { return; }

            int k = 0;
            foreach (Entity ent1 in ents_lines)
            {
                k++;
                // The inner loop runs over the same list, so every pair is visited twice, once in
                // each order; the ObjectId check below keeps a line from pairing with itself.
                foreach(Entity ent2 in ents_lines)
                {
                    if (ent1 is Line && ent2 is Line && ((ent1 as Line).StartPoint.DistanceTo((ent2 as Line).StartPoint) < 10) && ent1.ObjectId != ent2.ObjectId)
                    {
                        foreach (Entity ent_cr in ents_krug)
                        {
                            double r = (ent_cr as Circle).Radius;
                            // The break ends the circle search after the first circle that IsShod
                            // accepts for this pair.
                            if (IsShod(ent1 as Line, ent2 as Line, ent_cr as Circle))
                            {
                                milevo.acad_Func.SetColor_ByID(ent1.ObjectId, 1);
                                milevo.acad_Func.SetColor_ByID(ent2.ObjectId, 1);
                                milevo.acad_Func.SetColor_ByID(ent_cr.ObjectId, 3);
                                break;
                            }
                        }
                    }
                }
                // k counts outer lines, so when the 5000th line is reached the count is shown and
                // the command returns; with 12000 lines only the first 5000 are processed.
                if (k % 5000 == 0)
                {
                    System.Windows.Forms.MessageBox.Show("k = " + k.ToString());
                    return;
                }
                
            }
                      
        }

        /// <summary>
        /// Estimates floor area per site contour from section polylines and single-line floor
        /// texts, writing area labels for each section and a total and a Q value for each contour.
        /// </summary>
        [CommandMethod("PSM_GET_AREA_1")]
        ///Укажите контур площадки
        ///Укажите блок секции?
        ///Укажите полилинию секции
        public void acad_comm_get_area_01()
        {
            Entity ent_crs = null;
            Entity ent_crs_etag = null;
            bool flCancel = false;

            // The command continues only when get_ent sets the flag to true; every entity on the
            // picked contour's layer is then taken as a site contour.
            milevo.acad_Func.get_ent("Укажите контур площадки теплоснабжения", out flCancel, out ent_crs);
            if (!flCancel) { return; }

            List<Entity> ents_lines = new List<Entity>();
            string ent_crs_layer = ent_crs.Layer;
            milevo.acad_Func.get_Ents_criteria(ent_crs_layer, ref ents_lines, true);




            // The floor texts are gathered from the layer of this picked text, and each must later
            // parse as an integer.
            milevo.acad_Func.get_ent("Укажите текст с этажностями", out flCancel, out ent_crs_etag);
            if (!flCancel) { return; }

            List<Entity> ents_ets = new List<Entity>();
            milevo.acad_Func.get_Ents_criteria(ent_crs_etag.Layer, ref ents_ets, false);

            // An empty set stops the command with a message that suggests a multi-line text was
            // picked instead of single-line ones.
            if (ents_ets.Count == 0)
            {
                System.Windows.Forms.MessageBox.Show("Нет набора однострочных текстов."+'\n'+"Возможно был указан многострочный текст этажа");
                return;
            }

            List<Entity> zdania = new List<Entity>();


            Entity ent_crs_zdania_blk = null;
            bool fl_zdania_blk = false;
            // Only the flag from this pick is used; when it is true, polylines come from exploding
            // every INSERT in the drawing, not just the picked block.
            milevo.acad_Func.get_ent("Укажите блок секции здания (необязательно)"
                , out fl_zdania_blk, out ent_crs_zdania_blk);


            Entity ent_crs_zdania = null;
            bool fl_zdania = false;
            milevo.acad_Func.get_ent("Укажите полилинию секции здания"
                , out fl_zdania, out ent_crs_zdania);

            if (fl_zdania)
            {
                // Section polylines are every entity on the layer of the picked section polyline,
                // and exploded block polylines are appended after them.
                milevo.acad_Func.get_Ents_criteria(ent_crs_zdania.Layer, ref zdania, true);
            }
            


            if (fl_zdania_blk)
            {
                List<Entity> ents_blk = new List<Entity>();
                milevo.acad_Func.get_Ents_criteria_type("INSERT", ref ents_blk);

                foreach (Entity ttt in ents_blk)
                {
                    BlockReference bR = ttt as BlockReference;
                    DBObjectCollection collection = new DBObjectCollection();
                    bR.Explode(collection);
                    foreach(DBObject dddd in collection)
                    {
                        if(dddd is Polyline)
                        {
                            zdania.Add(dddd as Polyline);
                        }
                    }
                }

            }

            // Shows the three counts before any labels are written, so a zero count can be seen
            // before the calculation runs.
            System.Windows.Forms.MessageBox.Show("Секций = " + zdania.Count + '\n' + "Площадок = " + ents_lines.Count + '\n' + "Этажей = " + ents_ets.Count);

            // x numbers the contours from 1 and increases for each contour even when it gets no
            // total, so the S-n codes follow contour order.
            int x = 1;
            foreach(Entity ent_line in ents_lines)
            {
                Point3d p1 = milevo.acad_Func.get_ent_center(ent_line);

                double S_glob = 0.0;
                foreach(Entity z1 in zdania)
                {
                    double S = 0.0;

                    int num_S = 0;

                    Point3d p1z1 = milevo.acad_Func.get_ent_center(z1);
                    // A section belongs to this contour when its centre point lies inside it; the
                    // rest of the section outline is not checked.
                    if (point_InPolygone(p1z1, ent_line as Polyline) == 0)
                    {
                        foreach (Entity e1_ets in ents_ets)
                        {
                            Point3d p1_ets = milevo.acad_Func.get_ent_center(e1_ets);
                            // Each floor text whose centre lies inside the section adds its own
                            // product, so two floor texts inside one section add its area twice.
                            if (point_InPolygone(p1_ets, z1 as Polyline) == 0)
                            {
                                num_S = int.Parse((e1_ets as DBText).TextString.Trim());
                                // Area times floors: a floor text "5" in a section of area 120
                                // gives S = 600, labelled "S[5] = 600" at the section centre.
                                S = num_S * (z1 as Polyline).Area;
                                S_glob += S;
                                DBText txt1 = new DBText();
                                txt1.Height = 3.5;
                                string topic1 = "S[" + num_S + "] = ";
                                txt1.ColorIndex = 5;
                                // The format pads to at least three digits and rounds, so 45.4 is
                                // written as 045.
                                txt1.TextString = topic1 + String.Format("{0:000}", S);
                                txt1.Position = p1z1;
                                milevo.acad_Func.add_Ent(txt1);
                            } 
                        }
                    }

                }

                if (S_glob > 0)
                {
                    DBText txt_SS = new DBText();
                    txt_SS.Height = 3.5;
                    string kod = "S-" + x.ToString();
                    txt_SS.ColorIndex = 6;
                    // The total is rounded to a whole number, so 1234.6 becomes "1235=S-1" for the
                    // first contour.
                    txt_SS.TextString = String.Format("{0:#0}", S_glob) + "=" + kod;
                    txt_SS.Position = p1;
                    milevo.acad_Func.add_Ent(txt_SS);

                    DBText txt_QQ = new DBText();
                    txt_QQ.Height = 3.5;
                    txt_QQ.ColorIndex = 1;
                    // q comes from the rounded total, not the raw sum: a total of 2000 gives 2000
                    // × 0.000090 = 0.18, written as "Q = 0.1800".
                    double q = int.Parse(String.Format("{0:#0}", S_glob)) * 0.000090;
                    txt_QQ.TextString = "Q = " + String.Format("{0:#0.0000}", q) + " Гкал*ч" + kod;
                    // The Q label sits 4 units below the total label, which is placed at the
                    // contour centre.
                    txt_QQ.Position = new Point3d(p1.X, p1.Y - 4, 0);
                    milevo.acad_Func.add_Ent(txt_QQ);
                }
                x++;
            }
        }


        /// <summary>
        /// Estimates floor area per site contour from polylines inside every block reference, each
        /// multiplied by the block's attribute tagged ЭТАЖ.
        /// </summary>
        [CommandMethod("PSM_GET_AREA")]
        ///Укажите контур площадки
        ///Укажите блок фрагмента здания
        public void acad_comm_get_area()
        {
            Entity ent_crs = null;
            bool flCancel = false;
            milevo.acad_Func.get_ent("Укажите контур площадки", out flCancel, out ent_crs);
            if (!flCancel) { return; }

            Entity ent_blk = null;
            // The picked block is used only to confirm the pick; the blocks processed are all
            // INSERT entities gathered below.
            milevo.acad_Func.get_ent("Укажите блок фрагмента здания", out flCancel, out ent_blk);
            if (!flCancel) { return; }

            List<Entity> ents_blk = new List<Entity>();
            milevo.acad_Func.get_Ents_criteria_type("INSERT", ref ents_blk);
            
            List<Entity> ents_lines = new List<Entity>();
            string ent_crs_layer = ent_crs.Layer;
            milevo.acad_Func.get_Ents_criteria(ent_crs_layer, ref ents_lines, true);


            int x = 1;
            foreach (Entity e in ents_lines)
            {
                // Entities on the contour layer that are not polylines are skipped, and x then
                // stays unchanged, so S-n codes count only polyline contours.
                if (e is Polyline)
                {
                    Point3d p1 = milevo.acad_Func.get_ent_center(e);

                    double S_glob = 0.0;

                    foreach (Entity z1 in ents_blk)
                    {
                        BlockReference bR = z1 as BlockReference;
                        // get_attr_byName compares against upper-cased tags, so the attribute name
                        // is passed in upper case.
                        string atr_V = get_attr_byName(bR, "ЭТАЖ").Trim();
                        int atr_Vx = 0;
                        try
                        {
                            // A missing or non-numeric attribute leaves the floor count at 0, so
                            // that block's polylines add zero area while still getting a label.
                            atr_Vx = int.Parse(atr_V);
                        }
                        catch
                        {

                        }

                        

                        DBObjectCollection collection = new DBObjectCollection();
                        // Each block is exploded again for every contour, so the cost grows with
                        // contours times blocks.
                        bR.Explode(collection);

                        double S = 0.0;

                        bool fl_4 = false;

                        foreach (DBObject dd in collection)
                        {
                            // When the exploded block has more than two objects, every label
                            // written for that block gets the "(>2)" mark.
                            if(collection.Count > 2)
                            {
                                fl_4 = true;
                            }
                            if(dd is Polyline)
                            {
                                Polyline Polyline01 = dd as Polyline;
                                Point3d pz1 = milevo.acad_Func.get_ent_center(Polyline01);
                                // Only exploded polylines whose centre falls inside the current
                                // contour add area; other pieces of the block are ignored.
                                if (point_InPolygone(pz1, e as Polyline) == 0)
                                {                                 
                                    // For example, a block with ЭТАЖ = 9 holding a polyline of
                                    // area 50 adds 450, labelled "S[9] = 450".
                                    S = (Polyline01).Area * atr_Vx;
                                    S_glob += S;
                                    DBText txt0 = new DBText();
                                    txt0.Height = 1.0;
                                    string topic0 = "S[" + atr_Vx + "] = ";
                                    if (fl_4) { topic0 += " (>2)"; }
                                    txt0.ColorIndex = 1;
                                    txt0.TextString = topic0 + String.Format("{0:#0}", S);
                                    txt0.Position = pz1;
                                    milevo.acad_Func.add_Ent(txt0);
                                }
                            }                         
                        }
                    }
                    if (S_glob > 0)
                    {
                        DBText txt_SS = new DBText();
                        txt_SS.Height = 3.5;
                        string kod = "S-" + x.ToString();
                        txt_SS.ColorIndex = 3;
                        txt_SS.TextString = String.Format("{0:#0}", S_glob) + "=" + kod;
                        txt_SS.Position = p1;
                        milevo.acad_Func.add_Ent(txt_SS);

                        DBText txt_QQ = new DBText();
                        txt_QQ.Height = 3.5;
                        txt_QQ.ColorIndex = 1;
                        // Same Q rule as in PSM_GET_AREA_1: the rounded total times 0.000090.
                        double q = int.Parse(String.Format("{0:#0}", S_glob)) * 0.000090;
                        txt_QQ.TextString = "Q = " + String.Format("{0:#0.0000}", q) + " Гкал*ч" + kod;
                        txt_QQ.Position = new Point3d(p1.X, p1.Y - 4, 0);
                        milevo.acad_Func.add_Ent(txt_QQ);
                    }
                    x++;
                }
            }
            
        }

        /// <summary>
        /// Returns the text of the first attribute whose upper-cased tag equals attName, or of the
        /// first attribute at all when attName is empty; returns an empty string when the reference
        /// has no attribute collection or nothing matches.
        /// </summary>
        public string get_attr_byName(BlockReference blk, string attName)
        {
            AttributeCollection attCol = blk.AttributeCollection;
            if (attCol == null)
            {
                return "";
            } 

            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                foreach (ObjectId id in attCol)
                {
                    DBObject obj = tr.GetObject(id, OpenMode.ForRead);
                    AttributeReference acAtt = obj as AttributeReference;
                    // Only the tag is upper-cased, so attName must already be upper case to match.
                    if (acAtt.Tag.ToUpper() == attName || attName == "")
                    {
                        return acAtt.TextString;
                    }
                } 
                tr.Commit();
            }
            return "";
         }




        //point_InPolygone
        // 0 - внутри
        //-1 - снаружи или неопределенность
        public static int point_InPolygone(Point3d p, Polyline pl)
        {
            // The polygon test is delegated to piket.InPolygon, and it runs only when the chain
            // holds more than two points; smaller chains return -1.
            obmevel.psm_knl.psm_Kernel.piket pl2d = acadnet_primitive_LoadCoordPolyLine2D(pl);

            if (pl2d.Count() > 2)
            {
                if (pl2d.InPolygon(p.X, p.Y) == true)
                {
                    return 0;
                }
            }
            return -1;
        }

        /// <summary>
        /// Copies the polyline's vertices, in order, into a linked piket chain whose head is the
        /// first vertex and whose ID is the polyline handle.
        /// </summary>
        public static obmevel.psm_knl.psm_Kernel.piket acadnet_primitive_LoadCoordPolyLine2D(Polyline pl)
        {
            obmevel.psm_knl.psm_Kernel.piket pl1;

            int i;
            int j;

            // The polyline must have at least one vertex, as the head is built from vertex 0
            // before the loop adds vertices 1 to NumberOfVertices - 1.
            Point2d pd = pl.GetPoint2dAt(0);
            pl1 = new obmevel.psm_knl.psm_Kernel.piket(pd.X, pl.GetPoint2dAt(0).Y, null, null, null, null, "", false);            
            j = pl.NumberOfVertices;
            for (i = 1; i < j; i++)
            {
                // Only the vertex X and Y values are passed on, so each segment enters the chain
                // as a straight edge between vertices.
                pl1.Add(new obmevel.psm_knl.psm_Kernel.piket(pl.GetPoint2dAt(i).X, pl.GetPoint2dAt(i).Y, null, null, null, null, "", false));
            }
            pl1.ID = pl.Handle.ToString();

            return pl1;
        }





        /// <summary>
        /// Repeatedly offers keywords taken from the current item's connections and writes each
        /// chosen item as a text line, until the prompt returns something other than a keyword.
        /// </summary>
        [CommandMethod("PSM_SHEMA")]
        public void acad_comm_shema()
        {

            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;

            // The first standard name seeds the chain; its ppu_any supplies the first set of
            // choices.
            string s01 = milania.PPU_VARS.STD_PPU_NAME[0];
            ppu_any zzz = new ppu_any(s01);

            double y = 0;
            while (true)
            {
                PromptKeywordOptions promptKeywords = new PromptKeywordOptions("Что хотите добавить в трассу: ");
                promptKeywords.AllowNone = true;

                // Right after "Другие..." was chosen, SelectConnect gets 2 instead of 1 and the
                // extra "Другие..." keyword is not offered again.
                int fl_other = s01 == "Другие..." ? 2 : 1;

                List<string> conns = zzz.SelectConnect(fl_other);

                foreach (string kk in conns)
                {
                    promptKeywords.Keywords.Add(kk);
                }
                if (fl_other == 1)
                {
                    promptKeywords.Keywords.Add("Другие...");
                }

                // The first connection becomes the default, so SelectConnect must return at least
                // one entry.
                promptKeywords.Keywords.Default = conns[0];

                PromptResult pkres1 = ed.GetKeywords(promptKeywords);

                // AllowNone lets Enter end the prompt; that, a cancel, or any other non-keyword
                // status ends the loop.
                if (pkres1.Status != PromptStatus.Keyword) { break; }
                s01 = pkres1.StringResult;

                // "Другие..." writes no text and keeps the current ppu_any; only s01 changes,
                // which switches the next round to the other list.
                if (s01 != "Другие...")
                {
                    DBText txt = new DBText();
                    txt.Height = 1.0;
                    txt.TextString = s01;
                    txt.Position = new Point3d(0, y, 0);
                    // Texts stack upward from the origin in steps of 2 units, in the order the
                    // items were chosen.
                    y += 2;
                    milevo.acad_Func.add_Ent(txt);

                    // The chosen item becomes the source of the next round's choices.
                    zzz = new ppu_any(s01);
                }
            }
        }

       



        //PSM_SCALE_MULTI_ENT
        [CommandMethod("PSM_SCALE_MULTI_ENT")]
        public void acad_comm_ent_scale()
        {

            double scale01 = milevo.acad_Func.get_num("Масштаб");
            // A factor of 0, 1 or less than 0 ends the command before any selection, so only
            // positive factors other than 1 are applied.
            if (scale01 == 0 || scale01 == 1 || scale01 < 0)
            {
                return;
            }
            List<Entity> ents = get_user_ents("Укажите элемент");
            if (ents == null)
            {
                return;
            }

            foreach (Entity ent in ents)
            {
                // Every picked entity is scaled by the same factor through the helper; the final
                // argument -1 is passed as it stands.
                milevo.acad_Func.SetScale_EntById(ent.ObjectId, scale01, -1);
            }
        }



        //PSM_LINE_STR
        [CommandMethod("PSM_LINE_STR")]
        public void acad_comm_ent_str()
        {

            // The entered amount is added to each line's length; a negative amount shortens the
            // lines.
            double lenn = milevo.acad_Func.get_num("Удлинить на");
            

            List<Entity> ents = get_user_ents("Укажите отрезок");
            if (ents == null)
            {
                return;
            }

            // Only the first pick is type-checked here, and the loop skips any later entity that
            // is not a line.
            if (ents[0] is Line)
            {
                foreach (Entity ent in ents)
                {
                    if (!(ent is Line)) { continue; }
                    double lenn0 = ((ent as Line).Length);
                    // The factor makes the new length equal the old length plus the amount: a
                    // 10-unit line with an amount of 2 gets factor 1.2 and becomes 12 units long.
                    double scale01 = (lenn0 + lenn) / lenn0;
                    milevo.acad_Func.SetScale_EntById(ent.ObjectId, scale01, -1);
                }
            }
        }






    }
}
