using System;
using milevo;
using cartogramma_Earth_AutoCAD;
using System.Collections.Generic;
using System.Drawing;
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_Kernel;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;

using colodec_table;
using Autodesk.AutoCAD.Geometry;
using milania;

public partial class psm_connamds_F
    {
        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TEST_RECT_INTERSECT")]
        public void COMM_TEST_INSERTSECT_RTECT()
        {
            int count = 1000;
            List<RectangleF> list = new List<RectangleF>();
            Random rnd = new Random();
            int r_p_x = -1000;
            int r_p_y = -1000;
            int max_p = 20000;
            int max = 400;
            int min = 50;

            
            for (int i = 0; i < count; i++)
            {
                float x = r_p_x + rnd.Next(max_p);
                float y = r_p_y + rnd.Next(max_p);
                // Each side is min + Next(max - min), so it falls in 50..399.
                RectangleF rec = new RectangleF(x, y, min + rnd.Next(max - min), min + rnd.Next(max - min));
                list.Add(rec);
            }

            int indx_active = 80;

            RectangleF ActiveRect = list[indx_active];
            List<RectangleF> foundrect = list.FindAll(x => x.IntersectsWith(ActiveRect));
            List<Entity> ents = new List<Entity>();
            int i1 = 0;
            foreach (RectangleF rect in list)
            {
                Polyline polyline = new Polyline();
                // Vertices are inserted at index 0, so they end up in reverse order. The rectangle
                // is drawn downward from Y (Y - Height), while IntersectsWith treats it as
                // extending upward.
                polyline.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(rect.X, rect.Y), 0, 0, 0);
                polyline.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(rect.X + rect.Width, rect.Y), 0, 0, 0);
                polyline.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(rect.X + rect.Width, rect.Y - rect.Height), 0, 0, 0);
                polyline.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(rect.X , rect.Y - rect.Height), 0, 0, 0);
                polyline.Closed = true;
                if (indx_active == i1)
                {
                    polyline.LineWeight = Autodesk.AutoCAD.DatabaseServices.LineWeight.LineWeight040;
                    polyline.ColorIndex = 3;
                }

                ents.Add(polyline);
                i1++;
            }
            acad_Func.add_Ents(ents);


            ents.Clear();
            try
            {
                // The active rectangle intersects itself, so it is taken out to show only the
                // others in red.
                foundrect.Remove(list[80]);
            }
            catch
            {
            }
            foreach (RectangleF rect in foundrect)
            {
                Polyline polyline = new Polyline();
                polyline.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(rect.X, rect.Y), 0, 0, 0);
                polyline.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(rect.X + rect.Width, rect.Y), 0, 0, 0);
                polyline.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(rect.X + rect.Width, rect.Y - rect.Height), 0, 0, 0);
                polyline.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(rect.X, rect.Y - rect.Height), 0, 0, 0);
                polyline.Closed = true;
                polyline.ColorIndex = 1;
                polyline.LineWeight=Autodesk.AutoCAD.DatabaseServices.LineWeight.LineWeight040;
                ents.Add(polyline);

            }
            acad_Func.add_Ents(ents);



        }

#if PSM_REPEAT // repeated in psm_connamds_F.DepthsRoutesCartogram.cs, whose fuller copy is built
        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_PZM")]
        public void PSM_CARTOGRAMMA() {
            try {
                comcarta();
            } catch(Exception ex) {
                System.Windows.Forms.MessageBox.Show("Ошибка 193 " + ex.Message);
            }
        }
#endif

        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TK_DIA")]
        public void PSM_TK_DIA() {
            // The table set is created anew each time the dialog opens, so the list shows the
            // tables mgdTabs has when it is constructed.
            StaticBase.mt = new mgdTabs();
            FrmTabConstr ftc = new FrmTabConstr();
            if(StaticBase.mt.Tabs != null) {
                foreach(TabShapka ts in StaticBase.mt.Tabs) {
                    ftc.L_tabs.Items.Add(ts.root.Hdata.Data());
                }
            }
            ftc.ShowDialog();
        }

#if PSM_REPEAT // repeated in psm_connamds_F.DepthsRoutesCartogram.cs, whose fuller copy is built
        public void PSM_COL_DRAW_TEBLE(bool isDk, bool isMg) {
            Trasses trasses = (Trasses)psm_Vars.PrTrasses;
            trasses.GET_DATABASE_COLODEC_ALL();

            List<DataColdec> dt = trasses.SELECT_DATABASE_COLODEC("Дождевая канализация", isDk, isMg);
            mgdTabs mt = new mgdTabs();
            TabShapka ts = mt.MOSVODOSTOK(dt);
            mt.Tabs.Add(ts);
            Point3d p = new Point3d(0, 0, 0);
            bool f = acad_Func.get_pnt("Укажите точку размещения таблицы", ref p);
            if (!f) return;

            Entity ent = ts.CraeteTable(dt, p);
            acad_Func.add_Ent(ent);
        }

        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_V_LOTOK")]
        public void COMM_TRS_V_LOTOK() {
            string rept = "линейка" + '\t' + "бетон, м3" + '\t' + "щебень, м3" + '\t' + "сух. смесь, м3" + '\t' + "гидроизол., м2\r\n";
            Trasses trasses = (Trasses)psm_Vars.PrTrasses;

            DataMareialLotok summa = default(DataMareialLotok);
            foreach (Trassa trss in trasses) {
                if(trss.IsSamotek(false)) {
                    DataMareialLotok TrsSummaItog = default(DataMareialLotok);
                    foreach (Communic comi in trss.Trubs) {
                        DataMareialLotok TrsSumma = comi.LotokMaterial();

                        // Pipes with zero concrete volume are left out, and so are runs whose
                        // total is zero. The grand total still adds every run's total, zeros
                        // included.
                        if(TrsSumma.v_beton > 0) {
                            TrsSummaItog.Add(TrsSumma);
                        }

                    }
                    // Numbers go out with ',' as the decimal mark and tabs between columns, for
                    // pasting into a spreadsheet that uses a comma decimal.
                    if(TrsSummaItog.v_beton > 0) rept += trss.SolutionName + '\t' + TrsSummaItog.BETON_ALL().ToString().Replace('.', ',') + '\t' + TrsSummaItog.SHEBEN_ALL().ToString().Replace('.', ',') + '\t' + TrsSummaItog.v_suhsms.ToString().Replace('.', ',') + '\t'+ TrsSummaItog.s_bimtum.ToString().Replace('.', ',')  + "\r\n";
                    summa.Add(TrsSummaItog);
                }
            }
            rept += "для ВОР: " + '\t' + summa.BETON_ALL().ToString().Replace('.', ',') + '\t' + summa.SHEBEN_ALL().ToString().Replace('.', ',') + '\t' + summa.v_suhsms.ToString().Replace('.', ',') + '\t'+ summa.s_bimtum.ToString().Replace('.', ',') + "\r\n";
            // The specification line differs from the bill of quantities line only in its last
            // column: bitumen mass instead of area.
            rept += "для спецификации: " + '\t' + summa.BETON_ALL().ToString().Replace('.', ',') + '\t' + summa.SHEBEN_ALL().ToString().Replace('.', ',') + '\t' + summa.v_suhsms.ToString().Replace('.', ',')  + '\t'+ summa.MASSA_BUTUM().ToString().Replace('.', ',') + "\r\n";
            if(rept != "") { Clipboard.SetText(rept); System.Windows.Forms.MessageBox.Show("Отчёт по объёмам лотков копирован в буфер обмена!"); }
        }

        public List<Communic> getAllCommnucs(List<Trassa> trss) {
            List<Communic> cmms = new List<Communic>();
            foreach(var tr in trss){
                if(tr != null) {
                    foreach(var c in tr.Trubs) {
                        cmms.Add(c);
                    }
                }                
            }            
            return cmms;
        }

        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_GET_TRUSTEDPATHS")]
        public void COMM_GET_TRUSTED() {
            System.Windows.Forms.MessageBox.Show("Получение списка доверенных метоположений AutoCAD: " + '\n' + Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("TRUSTEDPATHS").ToString().Replace(";", "\r\n"));
        }

        public void COMM_SET_TRUSTED(bool show) {
            string s = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("TRUSTEDPATHS").ToString().ToUpper();
            string ppw = obmevel.psm_knl.psm_function_system.sys_GetAppPathWork(true).ToUpper();

            string[] arrs = new string[]{
             ppw + "\\AC_LOADER",
             ppw + "\\DALBELOR\\AC",
            };

            // An empty TRUSTEDPATHS always counts as a change, so both folders are appended; the
            // result then starts with ";".
            bool changes = s.Length == 0;
            if(!changes)
                foreach(string ss in arrs) {
                    // A plain substring test on the upper-cased list: a folder already present, or
                    // a longer path that contains it, is not appended again, so repeated runs
                    // leave the variable unchanged.
                    if(s.IndexOf(ss) == -1) {
                        s = s + ";" + ss;
                        changes = true;
                    }
                } else
                foreach(string ss in arrs) { s = s + ";" +ss; }

            if(changes) {
                // Written only when something was appended, to keep the variable as it was
                // otherwise.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TRUSTEDPATHS", s);
                if(show) COMM_GET_TRUSTED();
            } else {
                if(show) System.Windows.Forms.MessageBox.Show("Пути для программы Профиль были ранее добавлены");
            }


        }

        public void acadnet_Primitive_Rotate_ByRefEnt(Autodesk.AutoCAD.DatabaseServices.Entity ent, double angRad, Autodesk.AutoCAD.Geometry.Point3d basePnt) {
            ent.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Rotation(angRad, Autodesk.AutoCAD.Geometry.Vector3d.ZAxis, basePnt));
        }

        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_CART")]
        public void comcarta() {
            
            bool Iscreated = false;
            Entity ent = null;
            Autodesk.AutoCAD.Geometry.Point3d basept = new Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0);
            Autodesk.AutoCAD.Geometry.Point3d tpang = new Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0);
            acad_Func.get_ent("Укажите контур границы работ", out Iscreated, out ent);
            if(!Iscreated) return;
            if(ent as Polyline == null) return;

            if(!acad_Func.get_pnt("Укажите базовую точку", ref basept)) return;
            if(!acad_Func.get_pnt("Укажите точку для направления вертикали сетки", ref tpang)) return;

            // Angle that turns the base-to-direction vector onto +Y: a point straight above the
            // base point gives PI/2 - PI/2 = 0, one straight to the right gives PI/2. The outline
            // copy is rotated by it so the grid can be laid out axis-aligned, and each cell is
            // rotated back by -ang.
            double ang = Math.PI / 2 - Math.Atan2(tpang.Y - basept.Y, tpang.X - basept.X);
            Cartogramma cart = new Cartogramma(ent as Polyline, 20.0d);

            // A clone is rotated so the picked outline itself stays where it is in the drawing.
            Entity natui = ent.Clone() as Entity;
            
            acadnet_Primitive_Rotate_ByRefEnt(natui, ang, basept);

            var extn = natui.GeometricExtents;

            //минимальные размеры

            int lew = (int)(Math.Truncate((basept.X - extn.MinPoint.X) / cart.Size) + 1);

            // Cells counted from the base point to each side of the rotated extents. Truncate + 1
            // always gives at least one cell, even when the outline touches the base point; with
            // Size 20 and 45 units to the left, lew = 2 + 1 = 3.
            int prv = (int)(Math.Truncate((extn.MaxPoint.X - basept.X) / cart.Size) + 1);

            int niz = (int)(Math.Truncate((basept.Y - extn.MinPoint.Y) / cart.Size) + 1);

            int verx = (int)(Math.Truncate((extn.MaxPoint.Y - basept.Y) / cart.Size) + 1);

            int count_x = lew + prv;
            int count_y = niz + verx;

            // The work-boundary region is built once and reused for every cell subtraction below.
            Autodesk.AutoCAD.DatabaseServices.Region sreg = acadfunc.Polyline_To_Region(cart.zastr);

            if(true) {
                cart.figuras = new Figura[count_x, count_y];
                for(int xx = 0; xx < count_x; xx++) {
                    for(int yy = 0; yy < count_y; yy++) {
                        // Cell origins step by Size from the base point, so the grid always passes
                        // through the base point; column index lew is the one that starts at
                        // basept.X.
                        double xc = basept.X + (xx - lew) * cart.Size;
                        double yc = basept.Y + (yy - niz) * cart.Size;
                        Figura fig = new Figura(new Autodesk.AutoCAD.Geometry.Point2d(xc, yc), cart);

                        // The cell is rotated back by -ang before its region is made, so the
                        // overlap is measured against the outline in its real position.
                        acadnet_Primitive_Rotate_ByRefEnt(fig.qu, -ang, basept);
                        acad_Func.add_Ent(fig.qu);

                        Autodesk.AutoCAD.DatabaseServices.Region regN = acadfunc.Polyline_To_Region(fig.qu);
                        // Overlap of the cell with the boundary goes into fig before GET_OTMETKY,
                        // which runs after it in this loop.
                        acadfunc.BoolSubstrackt(sreg, regN, fig);

                        fig.GET_OTMETKY();

                        cart.figuras[xx, yy] = fig;
                    }
                }

                // A failing report only shows a message box; the cells are already added to the
                // drawing and stay there.
                try { cart.acadReport(-ang, basept); } catch(Exception ex) { System.Windows.Forms.MessageBox.Show(ex.Message); }
                if(cart != null) GC.SuppressFinalize(cart);



            }



        }



        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_SET_TRUSTEDPATHS")]
        public void COMM_SET_TRUSTED_SHOW() {
            COMM_SET_TRUSTED(true);
        }

        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_SET_TRUSTEDPATHS_HIDE")]
        public void COMM_SET_TRUSTED() {
            COMM_SET_TRUSTED(false);
        }

        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_VDS_SET_DIA_COL")]
        public void COMM_TRS_VDS_SET_COL_DIA() {

            Trasses trasses = (Trasses)psm_Vars.PrTrasses;
            List<Trassa> trams = trasses.FindByType("Дождевая канализация");
            trams = trams.FindAll(x => x.peresLock != "Да");
            if(trams == null) return;
            if(trams.Count == 0) {
                System.Windows.Forms.MessageBox.Show("Нет трасс водосточных сетей для гидравлического расчета");
                return;
            }

            // All pipes of the unlocked runs are gathered first, so node diameters take in pipes
            // from neighbouring runs too.
            List<Communic> cmms = this.getAllCommnucs(trams);

            foreach (Trassa trss in trams) {
                // A single-pipe run gets its end well marked through asRight. Longer runs get left
                // wells of pipes with a predecessor, and the last pipe's end well through asRight.
                if(trss.Trubs.Count == 1) {
                    if(trss.Trubs[0].IsColVis(true)) {
                        Communic tr = trss.Trubs[0];
                        SelectTypeCol(ref tr, false, true, ref cmms);
                    }
                } else {
                    for(int i = 0; i < trss.Trubs.Count; i++) {
                        Communic tr = trss.Trubs[i];
                        SelectTypeCol(ref tr, false, i == trss.Trubs.Count - 1, ref cmms);

                    }
				}

                // Changed well types are saved per run after its pipes are processed.
                trss.SaveLocal_Data_Segments(false, false);
            }


        }

        public int GetMaxDaimNode(List<Communic> cmms, piket pos) {
            // Pipes meeting at a node are found by a 2D match on either end of the plan segment,
            // using the 3 and 0 passed to PntEqual2D. The result is the largest project diameter
            // among them, or 0 when no pipe matches.
            List<Communic> findhod = cmms.FindAll(x => x.AXE.PlanSegment.PntEqual2D(pos, 3, 0) || x.AXE.PlanSegment.GetBase().PntEqual2D(pos, 3, 0));
            if(findhod == null) return 0;
            int maxI = 0;
            foreach(var c in findhod) maxI = Math.Max(maxI, c.GetProjectDia(false));
            return maxI;
        }

        public void SelectTypeCol(ref Communic trb, bool IsFirst, bool asRight, ref List<Communic> cmms) {
            if(asRight && trb.IsColVis(true)) {
                // The right-hand well is handled here only when the pipe has no following pipe,
                // which is the end of the run.
                if(trb.GetNextTrb(1) == null) {
                    double r = 0;
                    int cl = 5;

                    int MaxDaimyu = this.GetMaxDaimNode(cmms, trb.AXE.PlanSegment.GetBase());
                    // Manhole type goes by the largest diameter at the node: 600..800 gives ДКСУ-4
                    // with a 0.75 circle, above 800 gives ДКСУ-6 with a radius 1 circle in colour
                    // 1. Below 600 leaves the type field untouched and nothing is drawn.
                    if(600 <=  MaxDaimyu && MaxDaimyu <= 800) { r = 0.75; trb.dtColRight.typeCol_ = "ДКСУ-4"; }
                    if(MaxDaimyu > 800) { cl = 1; r = 1; trb.dtColRight.typeCol_ = "ДКСУ-6"; }

                    if(r > 0) {
                        Circle circle = new Circle(new Autodesk.AutoCAD.Geometry.Point3d(trb.AXE.PlanSegment.GetBase().x, trb.AXE.PlanSegment.GetBase().y, 0), Autodesk.AutoCAD.Geometry.Vector3d.ZAxis, r);
                        circle.ColorIndex = cl;
                        circle.LineWeight = Autodesk.AutoCAD.DatabaseServices.LineWeight.LineWeight040;
                        acad_Func.add_Ent(circle);
                    }
                }
            }
            // Start of a run: the pipe has no previous pipe. Callers pass IsFirst false, so only
            // the block below marks wells.
            if(IsFirst && trb.GetPrevTrb(1) == null) {
                if(trb.IsColVis(false)) {
                    double r = 0;
                    int cl = 5;

                    int MaxDaimyu = this.GetMaxDaimNode(cmms, trb.AXE.PlanSegment);
                    if(600 <= MaxDaimyu && MaxDaimyu <= 800) { r = 0.75; trb.dtColLeft.typeCol_ = "ДКСУ-4"; }
                    if(MaxDaimyu > 800) { cl = 1; r = 1; trb.dtColLeft.typeCol_ = "ДКСУ-6"; }

                    if(r > 0) {
                        Circle circle = new Circle(new Autodesk.AutoCAD.Geometry.Point3d(trb.AXE.PlanSegment.x, trb.AXE.PlanSegment.y, 0), Autodesk.AutoCAD.Geometry.Vector3d.ZAxis, r);
                        circle.ColorIndex = cl;
                        circle.LineWeight = Autodesk.AutoCAD.DatabaseServices.LineWeight.LineWeight040;
                        acad_Func.add_Ent(circle);
                    }
                }
			}

            // The left well of every pipe that has a previous pipe is marked, so each inner node
            // is handled once, from the pipe downstream of it.
            if(trb.IsColVis(false) && trb.GetPrevTrb(1) != null) {
                double r = 0;
                int cl = 5;
                int MaxDaimyu = this.GetMaxDaimNode(cmms, trb.AXE.PlanSegment);
                if(600 <= MaxDaimyu && MaxDaimyu <= 800) { r = 0.75; trb.dtColLeft.typeCol_ = "ДКСУ-4"; }
                if(MaxDaimyu > 800) { cl = 1; r = 1; trb.dtColLeft.typeCol_ = "ДКСУ-6"; }

                if(r > 0) {
                    Circle circle = new Circle(new Autodesk.AutoCAD.Geometry.Point3d(trb.AXE.PlanSegment.x, trb.AXE.PlanSegment.y, 0), Autodesk.AutoCAD.Geometry.Vector3d.ZAxis, r);
                    circle.ColorIndex = cl;
                    circle.LineWeight = Autodesk.AutoCAD.DatabaseServices.LineWeight.LineWeight040;
                    acad_Func.add_Ent(circle);
                }
            }

        }
#endif


        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_VDS_SHEMA_DIA")]
        public void COMM_TRS_VDS_SHOW() {
            Trasses trasses = psm_Vars.PrTrasses;
            List<Trassa> trams = trasses.FindByType("Дождевая канализация");
            trams = trams.FindAll(x => x.peresLock != "Да");
            int n_mod = 1;
            if(trams == null) return;
            if(trams.Count == 0) {
                System.Windows.Forms.MessageBox.Show("Нет трасс водосточных сетей для гидравлического расчета");
                return;
            }

            // Only the first character of Q_VDS_mode is read. n_mod is 1 unless that character is
            // a digit.
            int.TryParse(psm_Vars.psmSettings.Q_VDS_mode[0].ToString(), out n_mod);

            foreach(var trm in trams) {
                // Catchment areas are fetched before the calculation, which reads them from the
                // runs.
                acad_Func.GET_BASSEIN_AREA(trm);
            }

            string report = "";
            ManagerData_VDS.init_data();
            ManagerData_VDS.trss = trams;
            ManagerData_VDS.Сalc(ref report, n_mod);
            if(ManagerData_VDS.shems != null) {
                // One form is kept and reused across calls; it is only created if it does not
                // exist yet.
                if (psm_vars.fQ == null)
					psm_vars.fQ = new FrmQParam();
                psm_vars.fQ.loadTree(ManagerData_VDS.shems);
                psm_vars.fQ.Show();
            }
        }


        public void COMM_VDS_Q_ML_TO_PLAN() {
            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if(doc == null) return;
            Autodesk.AutoCAD.DatabaseServices.Database database = doc.Database;
            foreach (var shm in ManagerData_VDS.shems) {
                if(shm != null) {
                    foreach(var pot in shm.pots) {

                        piket c_start = pot.Mytrb.AXE.PlanSegment;
                        // Midpoint of the pipe's plan segment, written as min + |difference| / 2.
                        // For ends at x = 10 and 4 this gives 4 + 3 = 7. The leader is drawn 5
                        // units up and to the right of it.
                        double x1 = (Math.Min(c_start.x, c_start.GetBase().x)) + (Math.Abs((c_start.x - c_start.GetBase().x)) / 2);
                        double y1 = (Math.Min(c_start.y, c_start.GetBase().y)) + (Math.Abs((c_start.y - c_start.GetBase().y)) / 2);
                          

                        Autodesk.AutoCAD.Geometry.Point3d p0 = new Autodesk.AutoCAD.Geometry.Point3d(x1, y1, 0);
                        Autodesk.AutoCAD.Geometry.Point3d p1 = new Autodesk.AutoCAD.Geometry.Point3d(x1 + 5, y1 + 5, 0);

                        MLeader mml = null;
                        acad_Func.acadnet_add_MLeader(pot.Report_ML, p0, p1,ref mml,database);
                        if(mml!=null) acad_Func.add_Ent(mml);
                    }
                }
            }
        }





        public void COMM_VDS_Q_OUT_TAB() {
            char sp = '\t';
            string rr_ret = "Интервал" + sp + "Бассейн" + sp + "Площ. уч., м2 " + sp + "Площ. общ., м2 " + sp + "Ф" + sp + "Длина, м" + sp + "Матер., м" + sp + "Диам. вн., мм" + sp + "Уклон" + sp + "Vр, м/с" + sp + "t1, мин." + sp + "t2, мин." + sp + "n" + sp + "A" + sp + "Qр, л/с" + sp + "Qтр, л/с" + "\r\n";
            string ret = "";
            foreach(var shm in ManagerData_VDS.shems) {
                // The header row is repeated before each scheme, so every block in the pasted
                // table has its own headings.
                ret += rr_ret;
                if(shm != null) {
                    foreach(var pot in shm.pots) {
                        ret += pot.Report_TB;
                    }
                }
            }
            Clipboard.SetText(ret);
        }

        public void COMM_VDS_Q_CALC() {
            foreach (var shm in ManagerData_VDS.shems) {
                if(shm != null) {
                    string rept = "";
                    shm.EXECUTE_SHEMA(ref rept);
                }
            }
        }

        [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_VDS_SHEMA_S")]
        public void COMM_TRS_VDS_SHEMA() {
            Entity buff = null;
            bool f = false;
            acad_Func.get_ent("Выберите контур бассейна", out f, out buff);
            if(!f) return;

            List<Entity> ents = new List<Entity>();
            // Every entity sharing the picked contour's DXF type and layer is treated as a
            // catchment outline.
            acad_Func.get_Ents_criteria_type_layer(buff.GetRXClass().DxfName, buff.Layer, ref ents);
            if(ents.Count == 0) return;

            Trasses trasses = psm_Vars.PrTrasses;
            List<Trassa> trams = trasses.FindByType("Дождевая канализация");
            int ii = 0;
            foreach (var tram in trams) {
                tram.AXE.Reset();
                int i = 0;
                // i follows the enumerator, so the nth point of the axis is matched to pipe
                // Trubs[i]. That assumes the axis yields one point per pipe.
                while(tram.AXE.MoveNext()) {
                    piket pk = tram.AXE.Current;
                    foreach(var ent in ents) {
                        piket AreaPoly = acadnet_primitive_LoadCoordPolyLine2D(ent as Polyline);
                        if(AreaPoly.InPolygon(pk.x, pk.y)) {
                            // The first outline that contains the point wins; the entity handle
                            // string is the link kept on the pipe.
                            tram.Trubs[i].Bassein_ID = ent.Handle.ToString();
                            ii++;
                            break;
                        }
                    }

                    i++;
                }

                tram.SaveLocal_Data_Segments(false,false);
            }

            if(ii > 0) {
                System.Windows.Forms.MessageBox.Show("Найдено " + ii.ToString() + "\n элементов бассейнов для участков сетей");
                if(psm_vars.fQ != null) psm_vars.fQ.Show();
            }
        }
    }
