using System;
using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.GraphicsSystem;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Kernel;
using milevo;
using psm_data_panshet;

using System.Windows.Input;
using System.Collections.Generic;
using System.Linq;


using milania;
    
    public partial class psm_connamds_F {
     
     // ПЕРЕНУМЕРИРОВАНИЕ МУЛЬТИВЫНОСОК НВК 
        [CommandMethod("PSM_TRS_COL_RENAME")]
        public void COMM_COL_RENAME()
        {

            //-------контроль трасс
            Trassa ActiveTrassa = psm_Global.psm_Vars.ActiveTrassa;
            if (ActiveTrassa == null) { return; }
            if (psm_Global.psm_Vars.ActiveTrassaIndex < 0) { return; }
            if (ActiveTrassa.isNVK() == false) { return; }


            //-------задание стартового номера
            int num = (int)milevo.acad_Func.get_num("Начать с номера");
            // cancel stays true only when a pick succeeded; the checks below test only the
            // returned entity, not this flag.
            bool cancel = false;


            //-------выбер первичной выноски
            Entity eRight1 = null;
            milevo.acad_Func.get_ent("Укажите начальную мультивыноску", out cancel, out eRight1);
            if (eRight1==null) { return; }
            if (eRight1 is MLeader == false) { return; }
            ObjectId sObjML_Right1 = eRight1.ObjectId;


            //-------выбор последней выноски 
            ObjectId sObjML_Right2;
            Entity eRight2 = null;
            milevo.acad_Func.get_ent("Укажите конечную мультивыноску", out cancel, out eRight2); 
            if (eRight2 == null) { return; }
            if (eRight2 is MLeader == false) { return; }
            sObjML_Right2 = eRight2.ObjectId;
            //-------поиск выносок

            bool IsEnd=false;
            List<MLeader> entsD = new List<MLeader>();


            //------- выбор всех выносок НВК на чертеже
            List<Entity> entsD_All = new List<Entity>();
            // Candidates are every entity sharing the first leader's DXF type and layer, so
            // leaders on other layers are never renumbered.
            acad_Func.get_Ents_criteria_type_layer(eRight1.GetRXClass().DxfName, eRight1.Layer, ref entsD_All);

            double dopusk = psm_Global.psm_Vars.psmSettings.DopuskPlanLen;
            bool IsFirst = false;



            //Применение найденных выносов
            foreach (Communic comm in psm_Global.psm_Vars.ActiveTrassa.Trubs)
            {
                // Once the end leader has been reached, no further pipes are scanned, so the
                // collected list runs from the start leader to the end leader in route order.
                if (IsEnd == true) { break; }



                foreach (Entity ent in entsD_All)
                {
                    // A leader belongs to a pipe when it lies within the plan tolerance of the
                    // segment start on both X and Y, for example 0.3 and 0.2 off with a tolerance
                    // of 0.5.
                    piket pGe = comm.AXE.PlanSegment;
                    Point3d pt3 = new Point3d(0, 0, 0);
                    

                    if (getPOSML(ent as MLeader, ref pt3))
                    {
                       // Добавляем выноску для комм в начале комм
                        if (Math.Abs(pt3.X - pGe.x) < dopusk && Math.Abs(pt3.Y - pGe.y) < dopusk)
                        {
                            // Collection starts only once the chosen start leader is met; leaders
                            // of earlier pipes are passed over.
                            MLeader LeL = ent as MLeader; if (IsFirst == false) { IsFirst = sObjML_Right1 == LeL.ObjectId; }
                            if (IsFirst == true) { entsD.Add(LeL); if (IsEnd == false) { IsEnd = (LeL.ObjectId == sObjML_Right2); } }
                        }

                        // Добавляем выноску для комм в конце комм если это колодец и NULL
                        if (IsEnd == false)
                        {
                            Communic next = comm.GetNextTrb(1);
                            // Only the last pipe of the route, which has no next pipe, also takes
                            // a leader at its end point, so the final manhole gets a number too.
                            if (next == null && Math.Abs(pt3.X - pGe.GetBase().x) < dopusk && Math.Abs(pt3.Y - pGe.GetBase().y) < dopusk)
                            {
                                // This branch adds the leader even before the start leader has
                                // been found.
                                MLeader LeL = ent as MLeader; entsD.Add(LeL); IsEnd = (LeL.ObjectId == sObjML_Right2);
                            }
                        }


                    }



                }

            }

            //если выносок не найдено
            if (entsD.Count == 0) { MessageBox.Show("Элементы для изменения номеров не найдены"); return; }

            // Numbering is written only when the end leader was reached; otherwise nothing in the
            // drawing changes.
            if (IsEnd == true)
            {
                foreach (MLeader LeL in entsD)
                {

                    string tex = LeL.MText.Contents;
                    // The text before the trailing number is kept and the new number is appended,
                    // so each label keeps its prefix.
                    string fTex = GetSubStrBeforeNumRight(tex);
                    acadnet_Primitive_Mleader_SetText(LeL.ObjectId, fTex + num.ToString());
                    // Numbers rise by one per leader in collection order, so start 5 with three
                    // leaders gives 5, 6, 7.
                    num = num + 1;

                }

            }
          

        }

        /// <summary>
        /// Replaces the text of a multileader with s, inside a document lock so it also works when
        /// called from a modeless form.
        /// </summary>
        public void acadnet_Primitive_Mleader_SetText(ObjectId id, string s, Database db = null)
        {

            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null) return;
            if (db == null) db = doc.Database;
            using (DocumentLock dl = doc.LockDocument())
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    try
                    {
                        // The leader's text is set by assigning a changed clone back to MText;
                        // editing the returned MText in place is not assumed to write through.
                        MLeader line = (MLeader)tr.GetObject(id, OpenMode.ForRead, false, true);
                        MText new_t = (MText)line.MText.Clone();
                        new_t.Contents = s;
                        line.UpgradeOpen();


                        line.MText = new_t;

                        

                        // Any failure skips the commit, so the transaction is disposed and the
                        // leader stays unchanged.
                        tr.Commit();

                    }
                    catch { }
                }

            }
        }



        //контроль НВК на перепадах

        [CommandMethod("PSM_TRS_PEREPAD_CONTROL")]
        public void COMM_PEREPAD_CONTROL()
        {
            string rez = "";
            foreach (Trassa tr in psm_Global.psm_Vars.PrTrasses)
            {
                // Only gravity-flow routes are checked.
                if (tr.IsSamotek(false) == true)
                {

                    foreach (Communic comm in tr.Trubs)
                    {

                        Communic next = comm.GetNextTrb(1);
                        if (next != null)
                        {
                            if (next.IsColVis(false) == true)
                            {
                                // The drop is measured from the end level of this pipe to the
                                // start level of the next pipe plus its inner diameter in metres,
                                // for example 120.40 against 119.60 + 200/1000 gives 0.60.
                                double H1 = comm.AXE.GetBase().H1.H;
                                double H2 = next.AXE.H1.H + next.innerDia / 1000;
                                double hG = Math.Abs(H1 - H2);
                                // Drops over 0.5 m are reported as route name, manhole number and
                                // drop, one tab-separated line each.
                                if (hG > 0.500)
                                {
                                    rez = rez + tr.SolutionName + '\t' + next.dtColLeft.Col_Number + '\t' + string.Format("{0:0.00}", hG) + "\r\n";
                                }

                            }

                        }


                    }

                }


            }

            // The clipboard is set only when something was found, so an empty result leaves it
            // unchanged.
            if (rez != "")
            {
                System.Windows.Forms.Clipboard.SetText(rez);
            }



        }









       //разметка поевых трасс отдельного задания
        [CommandMethod("PSM_TRS_PIKET_100")]
        public void COMM_TRS_PIKET_100()
        {

            if (CONTROL_TRASSA())
            {
                foreach (Trassa tr in psm_Global.psm_Vars.PrTrasses)
                {
                Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                Entity en = null;
                acad_Func.get_obj_ByHandle(tr.AXE.ID, doc, ref en);
                if (en != null)
                {

                    Polyline pol = en as Polyline;
                    double dob = tr.dobavkaLEN;

                    // The first station is the next whole 100 m past the route's added starting
                    // length, for example 250 gives station 3.
                    int NumPk = (int)Math.Truncate(dob / 100) + 1;

                    acad_Func.acadnet_add_Layer("_PSM_TRS_PIKET_100");

                    while (true)
                    {
                        try
                        {

                            double W = 5;
                            // The distance along the polyline is the station chainage minus that
                            // added length, so station 3 lies 50 m from the polyline start.
                            Point3d pt = pol.GetPointAtDist((double)(NumPk * 100) - dob);
                            MLeader ml = null;
                            acad_Func.acadnet_add_MLeader("ПК" + NumPk.ToString(), new Point3d(pt.X, pt.Y, 0), new Point3d(pt.X + W, pt.Y + W, 0), ref ml, null, "");
                            ObjectId id = acad_Func.add_Ent(ml);
                            acad_Func.SetLayer_ent(id, "_PSM_TRS_PIKET_100");
                            NumPk = NumPk + 1;

                        }
                        catch { break; }

                    }
                    
                   
                }

                
                
                
                }






                }







        }








        //Создание Трасс с профиля
        [CommandMethod("PSM_TRS_GET_PROFIL")]
        public void COMM_TRS_GET_PROFIL()
        {
            try
            {
                if (psm_Global.psm_Vars.ActiveTrassa == null)
                {
                    MessageBox.Show("Ошибка 7 Трасса не выбрана.");
                    return;
                }
                if (psm_Global.psm_Vars.ActiveTrassa.IsGNB == false)
                {
                    MessageBox.Show("Тип трассы должен быть ГНБ.");
                    return;
                }
                //выбор полилинии
                Entity ent=null;
                bool cancep;
                // The pick result is tested only after the later prompts, so the user is asked for
                // every value before a cancelled pick is seen.
                acad_Func.get_ent("Выберите полилинию", out cancep, out ent);

                //выбор базовой точки
                Point3d bpnt = new Point3d(0, 0, 0);
                if (acad_Func.get_pnt("Базовая точка" ,ref bpnt)==false) { return; }

                //выбор отметок
                double h0 = acad_Func.get_num("Отметка земли в начале профиля");
                double mac= acad_Func.get_num("Масштаб");


                // cancep is true when the pick succeeded; a cancelled pick leaves the command
                // without building anything.
                if (cancep==false) { return; }
                if (ent is Polyline == false) { return; }
                
                Polyline pol = ent as Polyline;
                Trassa TRgetP=new Trassa();
                TRgetP.ControlSPnt = new arrPikets();

                // перебор вершин 
          double ln=psm_Global.psm_Vars.ActiveTrassa.WorkR;
          double Pos = 0;

          
                try
                {
                    while (true)
                    {
                        Point3d pnt = pol.GetPointAtDist(Pos);
                        Pos = Pos + ln;

                        // X is the offset from the base point and Y is the drawing height, both scaled
                        // by the scale factor, with the ground level at the start added to Y.
                        piket pPiket = new piket(((pnt.X-bpnt.X))* mac, (pnt.Y - bpnt.Y) * mac + h0, null, null,  null, null, "");
                        TRgetP.ControlSPnt.Add(pPiket);
                    }


                }
                //последнюю точку пропускаем
                catch { }




                
                psm_Global.psm_Vars.ActiveTrassa.GET_POINTS_GNB(TRgetP.ControlSPnt);

                
                psm_acad_Global.FUNC.FmainShow();
               



            }
            catch { }




        }
















        //Начало создания трассы 
        [CommandMethod("PSM_TRS_INIT")]
        public void COMM_TRS_INIT()
        {




            if (CONTROL_TRASSA())
            {
                
                    FrmStartData fStart = new FrmStartData();
                    fStart.Show();
                

            }


        }






        //Получение Комм-листа для существующей сети 
        public void COMM_EXIST_COMMS_SET(ref Communic comm)
        {

            //Первый колодец точки
            piket pStart=null;
            Point3d pnt1 = new Point3d(0, 0, 0);
            if (acad_Func.get_pnt("Укажите 1 точку сети", ref pnt1)==false){ return;}
            // cancel1 is true when the pick succeeded, so false means the command is left.
            bool cancel1 = false;Entity ent1;acad_Func.get_ent("Укажите номер колодца 1 точки ", out cancel1, out ent1);if (cancel1==false) { return; }
            Net_Node Kol_Start = read_Exist_Net_GetXdata(ent1);
            if (Kol_Start == null) { MessageBox.Show("Ошибка 95 Данные узла не получены.");  return; }
            // This loop repeats until GetConnect returns a connection, so a failing node keeps
            // asking.
            while (pStart == null) { pStart = GetConnect(Kol_Start, pnt1); }
            

            //вывод концовок  и выбор второй точки
            piket pEnd = null;
            Point3d pnt2 = new Point3d(0, 0, 0);
            if (acad_Func.get_pnt("Укажите 2 точку сети", ref pnt2) == false) { return; }
            bool cancel2 = false; Entity ent2; acad_Func.get_ent("Укажите номер колодца 2 точки ", out cancel2, out ent2); if (cancel2 == false) { return; }
            Net_Node Kol_End = read_Exist_Net_GetXdata(ent2);
            if (Kol_End == null) { MessageBox.Show("Ошибка 95 Данные узла не получены."); return; }
            while (pEnd == null) { pEnd = GetConnect(Kol_End, pnt2); }



          
            // The route runs from the start connection to the end connection; the diameter text is
            // taken from the start connection's H2 height value.
            pStart.Add(pEnd);
            comm = new Communic(pStart, false, true, false);
            comm.Specif = "d=" + pStart.H2.H;
            comm.DiaS_peres = pStart.H2.H.ToString();

            comm.EditPikets = true;


        }


      

          public Net_Node GET_EXIST_NODE(string rec_node)
          {
              


              string Num = "";
              // The record is tab separated: number, two values for the bottom and top levels,
              // point X, point Y, and text.
              string[] Elements = rec_node.Split('\t');
              double xKol = -999;
              double yKol = -999;

              double xP = 0;
              double yP = 00;
              string Rec = "";

              // Both comma and point are changed to the current culture's decimal separator, so
              // either form parses.
              string decSep=System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;



              try
              {
                  Num = Elements[0];
                  double.TryParse(Elements[1].Trim().Replace(",", decSep).Replace(".", decSep), out xKol);
                  double.TryParse(Elements[2].Trim().Replace(",", decSep).Replace(".", decSep), out yKol);
                  Rec = Elements[5];
                  double.TryParse(Elements[3].Trim().Replace(",", decSep).Replace(".", decSep), out xP);
                  double.TryParse(Elements[4].Trim().Replace(",", decSep).Replace(".", decSep), out yP);
                  
              }
              catch { }
              Net_Node Node1 = new Net_Node(Num, new psm_data_panshet.point2d(xP, yP), Rec, new psm_data_panshet.descrH(xKol,"дно"), new psm_data_panshet.descrH(yKol,"к.к."), "");

              return Node1;
          }



          public Net_Node read_Exist_Net_GetXdata(Entity e)
          {
              Net_Node rez = null;
              object[] data=null;
              // Only xdata under the given app name is read; data[1] holds the node record and
              // data[3] the newline-separated line records.
              acadnet_primitive_read_XdataByID(e.ObjectId, ref data, "ДАННЫЕ ПО ПЛАНШЕТУ");



              if(data!=null){

                  string[] nodes = null;
                  try { nodes = (data[3] as string).Split('\n'); } catch { }

                  if (nodes != null)
                  {
                      for (int i = 0; i < nodes.Length; i++)
                      {
                          try
                          {
                              string tec = "";
                              string se = nodes[i];
                              string[] Elements = se.Split('\t');

                              int ds = 0;
                              int.TryParse(Elements[1], out ds);
                           
                              
                              // The node is built once, on the first line record, so a node with
                              // no line records is returned as null.
                              if (rez == null)
                              {
                                  rez = GET_EXIST_NODE(data[1] as string);
                              }

                              if (rez != null)
                              {
                                  // A line record gives the name in field 0, an integer in field 1
                                  // used as X, and a level and its label in fields 4 and 5; a bad
                                  // record is skipped.
                                  Net_Line legl = new Net_Line(Elements[0], new psm_data_panshet.point2d(ds, 0), tec, new psm_data_panshet.descrH(Convert.ToDouble(Elements[4].Trim().Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture), Elements[5]), null);
                                  rez.cAdd(legl);
                              }
                          }
                          catch { }
                      }



                  }

              }





              return rez;
          }




          public bool acadnet_primitive_read_XdataByID(ObjectId id, ref object[] data, string AppName)
          {
              Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
              if (doc == null) return false;
              Database db = doc.Database;


              using (Transaction tr = db.TransactionManager.StartTransaction())
              {

                  try
                  {
                      DBObject ent = tr.GetObject(id, OpenMode.ForRead, false, true) as Entity;
                      ResultBuffer buf = (ent as Entity).XData;

                      if (buf != null)
                      {
                          TypedValue[] arr;
                          arr = buf.AsArray();
                          if (acadnet_load_data(ref data, arr, AppName) == false) 
                          { tr.Commit(); return false; }

                          // Returns without a commit when data was found; the read-only
                          // transaction is then disposed.
                          return true;
                      }

                      else
                      { tr.Commit(); return false; }


                  }

                  catch { tr.Commit(); return false; }


              }

          }





          public bool acadnet_load_data(ref  object[] data, TypedValue[] arr, string AppName)
          {
              try
              {
                  // An empty app name copies from the first item.
                  int st = -1; if (AppName == "") { st = 0; }
                  for (int i = 0; i < arr.Length; i++) { if (AppName == arr[i].Value.ToString()) { st = i; break; } }

                  if (st == -1) { return false; }
                  // data gets the app name entry and everything after it, so data[0] is the app
                  // name itself.
                  int le = arr.Length - 1 - st;


                  Array.Resize(ref data, le + 1);

                  int index2 = 0;
                  for (int i = st; i < arr.Length; i++)
                  {
                      data[index2] = arr[i].Value;
                      index2 = index2 + 1;
                  }

              }
              catch { return false; }


              return true;

          }


          public static bool IsNumeric(string s)
          {
              double result;
              return double.TryParse(s, out result);
          }
       

        //контроль диметра
          public int findDia(string txt) { 
          
            txt = txt.ToUpper().Replace(" ", "");
            string primsb = "D=";
            // Text without "D=" gives the default of 200.
            if (txt.IndexOf(primsb) == -1) { return 200;  }

            string[] rl = txt.Substring(txt.IndexOf(primsb)).Split('=');
            string dia = "";
            

            for (int i=1;i<rl.Length;i++) {
                    try
                    {
                        string dpp=rl[i];
                        // Digits are taken up to the first non-number after each '='; an empty run
                        // fails conversion and the next '=' is tried.
                        for (int j = 0; j < dpp.Length; j++)
                        {
                            char ml = dpp[j];
                            if (IsNumeric(ml.ToString()) == false) { break; }
                            dia = dia + ml;
                        }
                    
                 
                        return Convert.ToInt32(dia);
                    }
                    catch { continue; }
            }
            return 200;
          }                        
        
        
        [CommandMethod("PSM_FIND_DIA")]
        public void COMM_TEST_DIA()

        {

            while (true){
                bool cancel = false;
                Entity ent = null;
                acad_Func.get_ent("Укажите выноску", out cancel, out ent);
                // The loop repeats picks until a cancelled pick or a non-leader ends it.
                if (cancel==false) { return; }
                if (ent is MLeader == false) { return; }
                MLeader lEad = ent as MLeader;
                string gh = lEad.MText.Text;
                MessageBox.Show(gh + '\n' + findDia(gh).ToString());
            
            }



        }















#if PSM_REPEAT // repeated in psm_connamds_F.ImportWellLeaders.cs, whose fuller copy is built
        [CommandMethod("PSM_ADD_FROM_FILE")]
        public void COMM_MAKE_CIRCLE()
        {
            


            var openFileDialog1 = new OpenFileDialog();
            if (openFileDialog1.ShowDialog() == DialogResult.OK && openFileDialog1.FileName != null)
            {
             // The file is read in code page 1251; each line is number, X and Y separated by tabs.
             string[] lines = System.IO.File.ReadAllLines(openFileDialog1.FileName, System.Text.Encoding.GetEncoding(1251));
                List<Entity> L=new List<Entity>();
            



            foreach (string es in lines) {
                
                
                
                string[] elem=es.Split('\t');
                if (elem.Length>=3) {


                    try
                    {
                        string num = elem[0];
                        string decSep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                        double x = Convert.ToDouble(elem[1].Replace(",", decSep).Replace(".", decSep));
                        double y = Convert.ToDouble(elem[2].Replace(",", decSep).Replace(".", decSep));


                        // X and Y are swapped when drawn, so the file's first coordinate becomes
                        // the drawing Y.
                        Circle cr = new Circle(new Point3d(y, x, 0), new Vector3d(0, 0, 1), 1);
                        L.Add(cr);

                        DBText te = new DBText();
                        te.Position = new Point3d(y+1,x+1, 0);
                        te.TextString = elem[0];
                        te.Height = 3.5;
                        L.Add(te);

                    }
                    catch { }
                }                    
            
            
            }
                acad_Func.add_Ents(L);
            }

          }

          public double MyAng(Point2d p1, Point2d p2)
          {
          
              double dx = p2.X - p1.X;
              double dy = p2.Y - p1.Y;
              return Math.Atan2(dy, dx);
              
              
              
          }
#endif




          [CommandMethod("PSM_CIR_ANG")]
          public void COMM_ANG()
          {
              Entity CIR1=null;
              bool cancel=false;
              acad_Func.get_ent("окружность 1", out cancel, out CIR1);
              Entity CIR2 = null;
              acad_Func.get_ent("окружность 2", out cancel, out CIR2);
              // Both picks must be circles.
              if (cancel == false || CIR1 is Circle == false || CIR2 is Circle == false) { return; }
              double Ang = MyAng(acad_Func.Pnt3dToPnt2d((CIR1 as Circle).Center), acad_Func.Pnt3dToPnt2d((CIR2 as Circle).Center));
              // The angle is printed in degrees as 180·a/π.
              MessageBox.Show((180*Ang/Math.PI).ToString());
          

          }










#if PSM_REPEAT // repeated in psm_connamds_F.ImportWellLeaders.cs, whose fuller copy is built
          /// <summary>
          /// Ввывод панели со всеми RX объектами на них
          /// </summary>
          [CommandMethod("PSM_CONSOLE_TOOL")]
          public void comm_console_tool()
          {

              try
              {
                  milania.ToolBars pr = new milania.ToolBars();
                  pr.Show();


              }

              catch { MessageBox.Show("Ошибка 67: Не могу создать панель инструментов"); }
          }












          [CommandMethod("PSM_PSW_PROJ_TS")]
          public void comm_pasword_ts_project()
          {
              Dictionary<string, string> secs = new Dictionary<string, string>();
              int numer = 0;
              foreach (Trassa tr in psm_Global.psm_Vars.PrTrasses)
              {

                  foreach (Communic elem in tr.Trubs)
                  {
                      numer++;
                      obmevel.psm_knl.psm_uni_Sec.psm_Universal_Sec sec = elem.GetSecObj();
                      if (sec == null) continue; // a pipe without a section is not listed
                      if (secs.Keys.Contains<string>(sec.Name))
                      {
                          secs[sec.Name] = secs[sec.Name] + ", " + numer.ToString() + "-" + numer.ToString();
                      }
                      else
                      { secs.Add(sec.Name, numer.ToString() + "-" + numer.ToString()); }

                  }
              }
              obmevel.psm_knl.Sec_Clsses.SecUserCollection library_secs = psm_Global.psm_Vars.psm_lib.Secs;


              string rez = "";

              //выводим параметры
              foreach (KeyValuePair<string, string> keyValue in secs)
              {
                obmevel.psm_knl.psm_uni_Sec.psm_Universal_Sec sec = library_secs.FindByName(keyValue.Key);

                  if (sec!=null)
                      {
                      rez = rez + sec.USER_DECRIPTION_SEC(keyValue.Value) + "\r\n";
                      }

                  
              }
              
              if (rez != "") { Clipboard.SetText(rez); }
          

          }




          [CommandMethod("PSM_POLY_FROM_BUFFER_XY")]
          public void comm_import_XY()
          {

              acad_comm_import_polyline(false);

          }
          [CommandMethod("PSM_POLY_FROM_BUFFER_YX")]
          public void comm_import_YX()
          {

              acad_comm_import_polyline(true);

          }
#endif






          public void acad_comm_import_polyline(bool invert)
          {

             
                  try
                  {


                      string buf = System.Windows.Forms.Clipboard.GetText();
                      // The clipboard text is split into polylines at every letter s.
                      string[] polyes = buf.Split('s');

                      foreach (string element in polyes)
                      {
                          string[] points = element.Trim().Split('\n');
                          Polyline pol = new Polyline();
                          int index = 0;
                          foreach (string point in points)
                          {
                              try
                              {
                                  string[] coordes = point.Split(',');
                                  // Each point line must hold exactly two comma-separated numbers;
                                  // other lines are skipped.
                                  if (coordes.Length == 2)
                                  {
                                      double x = 0;
                                      double y = 0;
                                      if (double.TryParse(coordes[0], out x) && double.TryParse(coordes[1], out y) == true)
                                      {
                                        if (invert==true){
                                          pol.AddVertexAt(index, new Point2d(y, x), 0, 0, 0);
                                        }
                                        else
                                        {
                                            pol.AddVertexAt(index, new Point2d(x, y), 0, 0, 0);
                                        }
                                          index = index + 1;

                                      }

                                  }
                              }
                              catch { }

                          }
                          // A polyline is added even when it has no vertices.
                          acad_Func.add_Ent(pol);
                      }

                  }
                  catch { MessageBox.Show("НЕ ПОЛУЧИЛОСЬ!"); }
              

          }

#if PSM_REPEAT // repeated in psm_connamds_F.ImportWellLeaders.cs, whose fuller copy is built
          public List<Entity> getMLS()
          {
              bool cancel = false;
              Entity ent = null;
              acad_Func.get_ent("Укажите мультивыноску", out cancel, out ent);
              // Only multileaders on the picked leader's layer are returned.
              if (ent is MLeader == false) { MessageBox.Show("Выбранный элемент не является мультивыноской"); return null; }
              string layer = ent.Layer;
              List<Entity> rZ = new List<Entity>();
              //выбор мультивыносок на указанном слое
              acad_Func.get_Ents_criteria_type_layer("MULTILEADER", layer, ref rZ);
              return rZ;

          }
#endif

        }

