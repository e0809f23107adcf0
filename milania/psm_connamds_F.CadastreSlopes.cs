using System;
using System.Collections.Generic;

// lib autocad
using milevo;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using System.IO;

// lib knl
using obmevel.psm_knl;
using milania;


public partial class psm_connamds_F
{
   [CommandMethod("PSM_MAKE_STRUCT_LINE")]
    public void acad_comm_make_str_line()
   {
       List<Entity> list_KM = get_user_ents("Укажите отметку");
       List<Entity> list_polylines = get_user_ents("Укажите полилинию");

       if (list_KM == null) return;
       if (list_polylines == null) return;

       foreach (Entity pl in list_polylines)
       {
           if (!(pl is Polyline)) continue;
           List<psm_Kernel.piket> p_km = new List<psm_Kernel.piket>();

           foreach (Entity ent in list_KM)
           {
               Point3d p = new Point3d(0, 0, 0);
               if (acad_Func.cross_ent_pnt(pl, ent, ref p))
              {               
                  psm_Kernel.piket pk = new psm_Kernel.piket(p.X, 
                                                              p.Y,
                                                             null,
                                                             null,
                                                              null,
                                                              null,
                                                              "");

                  pk.StartLen = (pl as Polyline).GetDistAtPoint(new Point3d(
                      pk.x, pk.y, 0));

                  p_km.Add(pk);
              }
           }

           // At least three crossings are needed before the markers are drawn.
           if (p_km.Count > 2)
           {
               // Sorting by distance along the polyline makes the colour index follow the order in
               // which the crossings occur along the line.
               SortByLen(ref p_km, 0, (p_km.Count - 1));

               int index = 1;
               foreach (psm_Kernel.piket pk in p_km)
               {
                   Circle c = new Circle();
                   c.Center = new Point3d(pk.x, pk.y, 0);
                   c.Radius = 0.2;
                   // The colour index is the crossing's position along the line, counting from 1.
                   c.ColorIndex = index;
                   acad_Func.add_Ent(c);
                   index++;
               }
           }
       }

    }

#if PSM_REPEAT // repeated in psm_connamds_F.CoordsNumbers.cs, whose fuller copy is built
    /// <summary>
    /// This is an in-place quicksort on StartLen between indices First and Last inclusive. The
    /// middle element is the pivot. Elements equal to the pivot may end up on either side.
    /// </summary>
    public void SortByLen(ref List<psm_Kernel.piket> elem, int First, int Last) 
    {
	    int i=First;
	    int j=Last;

	    psm_Kernel.piket opot= elem[(First+Last)/2];
	    do
	        {

                while (elem[i].StartLen < opot.StartLen) i++;
                while (elem[j].StartLen > opot.StartLen) j--;
                if (i <= j)
                {
                    psm_Kernel.piket temp = elem[i];
                    elem[i] = elem[j]; elem[j] = temp;
                    i++; j--;
                }
	    } while (i<=j);
      	
	    // After partitioning, First..j and i..Last are the parts still to sort. Either can be
	    // empty.
	    if (First< j) SortByLen(ref elem, First, j);
	    if (i< Last) SortByLen(ref elem, i, Last);	
    }

    [CommandMethod("PSM_SCALE_MAX_2")]
    public void acad_comm_ent_scale_max()
    {


        // The command keeps asking for objects and scaling each one by 2 until the pick is
        // cancelled or returns nothing.
        while (true)
        {
            Entity _ent = null;
            bool flg = false;
            acad_Func.get_ent("Укажите элемент", out flg, out _ent);
            if (flg == false) return;

            if (_ent == null) return;     
              
            acad_Func.SetScale_EntById(_ent.ObjectId, 2, -1);
        }
    }

    [CommandMethod("PSM_SCALE_MIN_2")]
    public void acad_comm_ent_scale_min()
    {

        // This works like PSM_SCALE_MAX_2 but with a factor of 0.5, so each scale here undoes one
        // scale there.
        while (true)
        {
            Entity _ent = null;
            bool flg = false;
            acad_Func.get_ent("Укажите элемент", out flg, out _ent);
            if (flg == false) return;

            if (_ent == null) return;

            acad_Func.SetScale_EntById(_ent.ObjectId, 0.5, -1);
        }
    }


    [CommandMethod("PSM_EXPORT_COORDS")]
    public void acad_comm_export_coords()
    {
        // укажите объект
        string str = "";      
        bool flg = false;
        Entity _ent = null;
        
        acad_Func.get_ent("Укажите элемент", out flg, out _ent);
        if(flg == false) return;
        
        if (acad_entity_isCoors(_ent))
        {
            if (_ent is Polyline)
            {
                Polyline pl = _ent as Polyline;
                
                // Each vertex is written as "X,Y" on its own line. Bulges and Z are not written.
                for (int i = 0; i <= (pl.NumberOfVertices - 1); i++)
                {
                    str = str + pl.GetPoint2dAt(i).X.ToString() + ',' + pl.GetPoint2dAt(i).Y.ToString() + "\r\n";
                }

            }

            // If nothing was collected, no file dialog is shown.
            if (str != "")
            {
                SaveFileDialog dialog = new SaveFileDialog();
                dialog.Filter = "(Текстовые файлы)|*.txt";
                DialogResult result = dialog.ShowDialog();
                if (result == System.Windows.Forms.DialogResult.OK)
                {
                    System.IO.File.WriteAllText(dialog.FileName, str);
                }
            }
            
        }
        
    }

    public bool acad_entity_isCoors(Entity ent)
    {
        if (ent == null) return false;

        return ((ent is Line) || (ent is Polyline) || (ent is Face));

    }

    public void selectPostxt(ref DBText txt, Point3d p, Point3d pt)
    {
        // The text is anchored on the side away from point p, according to the quadrant pt lies in
        // relative to p. If pt lies on the same X or Y as p, the modes are left unchanged.
        if (pt.X > p.X && pt.Y > p.Y)
        {
            txt.HorizontalMode = TextHorizontalMode.TextLeft;
            txt.VerticalMode = TextVerticalMode.TextBase;
        }else if (pt.X < p.X && pt.Y > p.Y)
        {
            txt.HorizontalMode = TextHorizontalMode.TextRight;
            txt.VerticalMode = TextVerticalMode.TextBase;
        }
        else if (pt.X < p.X && pt.Y < p.Y)
        {
            txt.HorizontalMode = TextHorizontalMode.TextRight;
            txt.VerticalMode = TextVerticalMode.TextTop;
        }
        else if (pt.X > p.X && pt.Y < p.Y)
        {
            txt.HorizontalMode = TextHorizontalMode.TextLeft;
            txt.VerticalMode = TextVerticalMode.TextTop;
        }
    }

    private string KAD_NUN(string s)
    {
        string ret = s;
        try
        {
            string[] arr = ret.Split('_');

            string num = "";
            for (int i = 1; i < arr.Length; i++)
            {
                num = num + arr[i].ToString();
            }
            num = num.Replace("_", "");
            ret = "";
            // num has the first element removed and the rest joined. It is cut into 2 + 2 + 7
            // digits and then the remainder. Example: layer "ZU_50_21_0010203_45" gives
            // "5021001020345", then "50:21:0010203:45" once spaces are removed. If num has fewer
            // than 11 characters, the indexing throws and the catch returns the error marker.
            ret = num[0].ToString() + num[1].ToString() + " : ";
            ret = ret + num[2].ToString() + num[3].ToString() + " : ";
            for (int i = 4; i < 11; i++)
            {
                ret = ret + num[i].ToString();
            }
            ret = ret + ":";
            for (int i = 11; i < num.Length; i++)
            {
                ret = ret + num[i].ToString();
            }

            ret = ret.Replace(" ", "");
        }
        catch
        {
            ret = "ERROR_KADASTR_NUM[" + s + "]";
        }
        return ret;
    }

    [CommandMethod("PSM_MGGT_LOAD")]
    public void COMM_MGGT_LOAD() 
    {
        FrmMggtConvert frm = new FrmMggtConvert();
        frm.Show();
    }

    [CommandMethod("PSM_KADASTR_GET_NUMS")]
    public void COMM_GET_KADATSR_NUMS()
    {
        List<Entity> e = new List<Entity>();
        acad_Func.get_Ents_criteria_type("INSERT", ref e);
        if (e == null) return;

        int i=1;
        foreach (Entity ent in e)
        {

            string sKnNum = KAD_NUN(ent.Layer);

            DBText txt = new DBText();
            txt.SetDatabaseDefaults();
            txt.Position = acad_Func.get_ent_center(ent);

            string st = sKnNum;
            // KAD_NUN reports a failure only through this marker text, so the check looks for it
            // by substring. Failed labels keep the layer name and are coloured red.
            if (sKnNum.IndexOf("ERROR_KADASTR_NUM") != -1) {
                st = ent.Layer + "[" + sKnNum + "]";
                txt.ColorIndex = 1;
            }

            txt.Layer = ent.Layer;
            txt.TextString = st;
            

            acad_Func.add_Ent(txt);

            i++;

        }


        

    }
#endif

    [CommandMethod("PSM_KADASTR_POINTS")]
    public void acad_comm_kadastr_pnt()
   {
       // текущий чертеж
       Autodesk.AutoCAD.ApplicationServices.Document doc =
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

       if (doc == null) return;

       Autodesk.AutoCAD.DatabaseServices.Database db = doc.Database;


       string key = acad_Func.get_str("Маркер");
       int n_pnt = (int)acad_Func.get_num("Начать с номера");

       int n_pnt_zu = (int)acad_Func.get_num("НОМЕР ЗУ");

       int step = 1;
       
       // Each pass builds one parcel: its points, its outline and label, its parcel numbers and
       // its table. Only declining the table position ends the command.
       for (;;)
       {
           string header = "";
           Point3d p = new Point3d(0, 0, 0);
           Point3d p_t = new Point3d(0, 0, 0);

           List<Point3d> pL = new List<Point3d>();

           while (true)
           {
               bool flg_multileader = false;

               if (acad_Func.get_pnt("укажите точку кадастра", ref p) == false) break;

               // If the text placement point is not given, a leader that already exists may be
               // picked instead. Its digits become the current point number, and no new leader is
               // created.
               if (acad_Func.get_pnt("укажите точку размещения текста", ref p_t) == false)
               {
                   // а может быть мультивыноска была выбрана
                   bool flg = false;
                   Entity e = null;
                   acad_Func.get_ent("Укажите мультивыноску с номером точки", out flg, out e);

                   if (flg)
                   {
                       if ((e is MLeader)) {
                           string txt = (e as MLeader).MText.Text;
                           string num = "";
                           flg_multileader = true;

                           // Only the decimal digits of the leader text are kept, in order.
                           // Example: "т.12а" gives 12.
                           foreach (char ch in txt)
                           {
                               try
                               {
                                   int a = int.Parse(ch.ToString());
                                   num = num + a;
                               }
                               catch { }
                           }

                           if (num != "") {
                               n_pnt = int.Parse(num);                               
                           }
                       }
                       else {
                           // выбран не тот элемент
                           if (acad_Func.get_pnt("укажите точку размещения текста", ref p_t) == false) return;

                       }

                   }
                   else
                   {
                       if (acad_Func.get_pnt("укажите точку размещения текста", ref p_t) == false) return;
                   }
                   
               }
               
               string ss = key + n_pnt.ToString();

               if (flg_multileader == false)
               {

                   // MLeader
                   MLeader ml = null;
                   acad_Func.acadnet_add_MLeader(ss,
                                                  p,
                                                  p_t,
                                                  ref ml,
                                                  db,
                                                  "psm_500",
                                                  null
                                                  );

                   acad_Func.add_Ent(ml);
               }


               // Each coordinate row is written as name, Y, X, separated by tabs and ending in
               // '\n'. The table puts Y in its "x" column and X in its "y" column. Example: p =
               // (1200.5, 3400.25) under key "н" and number 7 gives "н7\t3400.25\t1200.50\n".
               string header_any = ss + '\t' + String.Format("{0:#0.00}", p.Y) + '\t' + String.Format("{0:#0.00}", p.X) + '\n';

               header = header + header_any;
               pL.Add(p);
              
               n_pnt = n_pnt + step;
           }
           
           string NameZu = "";
           if (pL.Count > 2)
           {

               Autodesk.AutoCAD.DatabaseServices.Polyline poly = new Autodesk.AutoCAD.DatabaseServices.Polyline();
               poly.SetDatabaseDefaults();
               poly.ColorIndex = 77;

               foreach (Point3d _p in pL)
               {
                   // Each vertex is inserted at index 0, so the polyline runs in the reverse order
                   // of the picks. This does not change the closed outline or its area.
                   poly.AddVertexAt(0, new Point2d(_p.X, _p.Y), 0, 0, 0);

               }
               poly.Closed = true;

               
               double area = poly.Area;
               acad_Func.add_Ent(poly);

               // A zero area means the points are collinear or repeated, so no parcel label is
               // asked for.
               if (area > 0)
               {
                   // выноска для текста
                   Point3d p1 = new Point3d(0, 0, 0);
                   Point3d p2 = new Point3d(0, 0, 0);
                   if (acad_Func.get_pnt("укажите 1 точку (ПОЗИЦИЯ ВЫНОСКИ ЗУ)", ref p1))
                   {
                       if (acad_Func.get_pnt("укажите 2 точку (ПОЗИЦИЯ ТЕКСТА ЗУ)", ref p2))
                       {
                           // MLeader
                           MLeader ml = null;
                           NameZu = "ЗУ" + n_pnt_zu.ToString() + " (" + String.Format("{0:#0.00}", area) + " м2)";

                           acad_Func.acadnet_add_MLeader(NameZu,
                                                          p1,
                                                          p2,
                                                          ref ml,
                                                          db,
                                                          "psm_2000",
                                                          null
                                                          );

                           acad_Func.add_Ent(ml);
                           n_pnt_zu++;


                       }
                   }

               }
           }

           string s_kad_num = "";
           while (true)
           {
               bool flg = false;
               Entity ent = null;
               acad_Func.get_ent("Укажите земельный участок", out flg, out ent);

               if (flg == false) break;

               // Each picked parcel contributes its layer name, formatted as a parcel number, on
               // its own line. All of them go into one merged table cell.
               s_kad_num = s_kad_num + KAD_NUN(ent.Layer) + "\r\n";

           }

           Point3d p_pos = new Point3d(0, 0, 0);
           if (acad_Func.get_pnt("Укажите точку размещения таблицы", ref p_pos) == false) break;

           acadnet_Add_Table(header,
                             s_kad_num,
                             p_pos,
                             NameZu
                             );
       }
       
    
    }

#if PSM_REPEAT // repeated in psm_connamds_F.CoordsNumbers.cs, whose fuller copy is built
    public void SetCell(Table t, int row, int col, string val)
    {
        t.Cells[row, col].Value = val;
    }
#endif

    public void acadnet_Add_Table(string s, string Header, Point3d pnt, string NameZU)
    {
        // Every row in s ends with '\n', so the split leaves one empty element at the end. For n
        // points, arr.Length is n + 1.
        string[] arr = s.Split('\n');
        try
        {
            if (arr.Length == 0) return;
        }
        catch { return; }
        

        Table table = new Table();
        table.SetDatabaseDefaults();

        // тип таблицы
        table.IsHeaderSuppressed = true;

        // расположение
        table.Position = pnt;
        table.IsTitleSuppressed = true;
        
        // кол-во колонок
        table.NumColumns = 3;

        // кол-во строк
        int std = 4;
        // Rows 1–3 hold the fixed headings and rows from std onward hold the points, plus one more
        // row at the end. Example: 4 points give arr.Length 5 and 9 rows (0..8). The points go in
        // rows 4..7 and row 8 repeats the first point.
        table.NumRows = arr.Length + std;

        
        string[] _1arr = arr[0].Split('\t');
        
        // объединение ячеек       
        table.MergeCells(CellRange.Create(table,
                                        1,
                                        1,
                                        1,
                                        2
                                        ));
        // заполнение таблицы
        SetCell(table, 1, 0, "Кадастровый номер земельного участка (в случае наличия)");
        // The caller passes the parcel number list as Header and the coordinate rows as s.
        if (Header != "") SetCell(table, 1, 1, Header);
        

        SetCell(table, 2, 0, "Координаты");
        SetCell(table, 2, 1, "x");
        SetCell(table, 2, 2, "y");
        


        table.MergeCells(CellRange.Create(table,
                                     3,
                                     0,
                                     3,
                                     2
                                     ));
        SetCell(table, 3, 0, NameZU);
        // The loop stops at Length-2 so the empty element after the last '\n' is skipped.
        for (int i=0; i<=(arr.Length-2); i++)
        {
            string[] cols = arr[i].Split('\t');

            for (int j=0; j<3; j++)
            {
                SetCell(table, i + std, j, cols[j]);
            
                // последняя строка  
                if(i==(arr.Length-2)) SetCell(table, table.Rows.Count-1, j, _1arr[j]);
                
            }

           
        }


        double Length_Colum = 30;
        table.SetColumnWidth(0, Length_Colum);
        table.SetColumnWidth(1, Length_Colum);
        table.SetColumnWidth(2, Length_Colum);

        acad_Func.add_Ent(table);
    }
    
#if PSM_REPEAT // repeated in psm_connamds_F.CoordsNumbers.cs, whose fuller copy is built
    [CommandMethod("PSM_TXT_INC")]
    public void acad_comm_text_increment()
    {

        
        // настройки текста
        string key = acad_Func.get_str("Маркер(необязательно):");
        
        double height = (double)acad_Func.get_num("Высота текста");
        if (height <= 0) return;

        int n_pnt = (int)acad_Func.get_num("Начать с номера");

        // A step of zero is rejected because every label would get the same number. A negative
        // step counts down.
        int step = (int)acad_Func.get_num("Укажите шаг следования");
        if (step == 0) return;
        
        Autodesk.AutoCAD.Geometry.Point3d p = new Point3d(0,0,0);
        while (true)
        {

            if (acad_Func.get_pnt("укажите точку размещения", ref p) == false) return;

            DBText txt = new DBText();
            txt.SetDatabaseDefaults();
            txt.Position = new Point3d(p.X, p.Y, 0);
            
            string s = "";
            // The marker and a hyphen are added only if the marker has something other than
            // whitespace. Example: "A", 5 gives "A-5".
            if (key.Trim() != "") s = key + "-";
              

            txt.TextString = s + n_pnt.ToString();
            txt.Height = height;
            acad_Func.add_Ent(txt);

            n_pnt = n_pnt + step;

        }

    }
#endif

    [CommandMethod("PSM_BERG")]
    public void acad_comm_berg()
    {
        
        
        double step = 1;

        

        step = acad_Func.get_num("Укажите шаг");
        // A step of zero is replaced by 1, so the division by step below never divides by zero.
        if (step == 0) step = 1;

        Polyline p1 = acad_Func.get_pl("Укажите полилинию верха откоса");
        if (p1 == null) return;

        Polyline p2 = acad_Func.get_pl("Укажите полилинию подошвы откоса");
        if (p2 == null) return;

        double a1 = 0;
        double a2 = 0;

        Point3d p1_start = new Point3d(0, 0, 0);
        Point3d p2_start = new Point3d(0, 0, 0);
       
        List<Entity> all_Lines = null;

        while (true)
        {
            double dLen = 0;
            double dLen_2 = 0;

            Point3d p_c_1 = new Point3d(0, 0, 0);
            Point3d p_c_2 = new Point3d(0, 0, 0);
            Point3d p_c_1_2 = new Point3d(0, 0, 0);
            Point3d p_c_2_2 = new Point3d(0, 0, 0);

            if (acad_Func.get_pnt("Укажите 1 точку верхнего интервала", ref p_c_1) == false)
      
            {
                return;
            }

            if (acad_Func.get_pnt("Укажите 2 точку верхнего интервала", ref p_c_2) == false) { 
                return; 
            }

            if (acad_Func.get_pnt("Укажите 1 точку нижнего интервала", ref p_c_1_2) == false)
            {
                return;
            }

            if (acad_Func.get_pnt("Укажите 2 точку нижнего интервала", ref p_c_2_2) == false)
            {
                return;
            }
            

            bool b1 = false;
            bool b2 = false;


            try
            {
                if (Get_ControlPoint(p1, ref p_c_1, ref p_c_2, ref dLen, ref b1) == false) break; 
                if (Get_ControlPoint(p2, ref p_c_1_2, ref p_c_2_2, ref dLen_2, ref b2) == false) break;

                double len1 = p1.GetDistAtPoint(p_c_1);
                double len2 = p2.GetDistAtPoint(p_c_1_2);

                // a2 is the number of whole steps along the upper interval. a1 spreads the same
                // number of steps over the lower interval, so every stroke links matching
                // fractions of the two edges. Example: upper 10, step 1, lower 5 gives a2 = 10 and
                // a1 = 0.5.
                a2 = (int)(dLen / step);
                a1 = (double)(dLen_2 / a2);

                if (all_Lines == null) { all_Lines = new List<Entity>(); }else { all_Lines.Clear(); }

                p1_start = p_c_1;
                p2_start = p_c_1_2;

                double _first_st = acad_Func.get_num("Начать 1 с длинного штриха или 0 - с короткого:");

                int _start_flg = 0;
                // Any nonzero answer means start with a long stroke.
                if (_first_st == 0)  _start_flg = 0;
                else _start_flg = 1;


                _first_st = _start_flg;


                bool b = _first_st == 1;
                // The bound is inclusive, so a2 + 1 strokes are drawn and both ends of the
                // interval are covered.
                for (int i = 0; i <= a2; i++)
                {
                    Line l_line = new Line(p1_start, p2_start);

                    // Strokes alternate between long and short. A short stroke is cut at its
                    // midpoint, so it reaches halfway down the slope.
                    if (!b)
                    {
                        Point3d l_center = acad_Func.get_ent_center(l_line);
                        l_line.EndPoint = l_center;
                    }


                    b = !b;
                    all_Lines.Add(l_line);


                    // If the first picked point lies farther along the polyline than the second,
                    // the walk runs backwards, toward the start of the polyline.
                    if (b1)
                    {
                        len1 = len1 - step;
                    }
                    else { len1 = len1 + step; }

                    if (b2)
                    {
                        len2 = len2 - a1;
                    }
                    else { len2 = len2 + a1; }

                    try
                    {
                        p1_start = p1.GetPointAtDist(len1);
                        p2_start = p2.GetPointAtDist(len2);
                    }
                    catch { }



                }

                acad_Func.add_Ents(all_Lines, false);

            }
            catch (System.Exception e)
            {
                MessageBox.Show(e.Message);
                break;

            }
        }
        
    }

#if PSM_REPEAT // repeated in psm_connamds_F.CoordsNumbers.cs, whose fuller copy is built
    public bool Get_ControlPoint(Polyline pl,
                       ref Point3d p1,
                       ref Point3d p2,
                       ref double interval,
                       ref bool revers
                       )
    {
        try
        {
            double dLen_1 = pl.GetDistAtPoint(p1);
            double dLen_2 = pl.GetDistAtPoint(p2);

            // interval is the signed distance along the polyline between the two picks. Equal
            // distances give false because there is nothing to hatch.
            interval = dLen_2 - dLen_1;

            if (interval == 0) return false;

            // A negative interval means the points were picked against the polyline direction. The
            // distances are swapped so the interval is positive, and revers tells the caller to
            // walk backwards. p1 and p2 are not swapped.
            if (interval < 0)
            {
                dLen_1 = pl.GetDistAtPoint(p2);
                dLen_2 = pl.GetDistAtPoint(p1);

                interval = dLen_2 - dLen_1;

                if (interval == 0) return false;

                revers = true;

            }

            return (interval > 0);
        }
        catch { return false; }
    }

    
    [CommandMethod("PSM_COLS_TEST")]
    public void acad_comm_import_textfile_01()
    {      
        string path = @"I:\Объект-01\_PROJECT_CIVIL\Автоматизация REVIT";

        OpenFileDialog ofd1 = new OpenFileDialog();

        if (Directory.Exists(path)) ofd1.InitialDirectory = path;
        


        if (ofd1.ShowDialog() == DialogResult.OK)
        {
            if ((ofd1.FileName != "") && (File.Exists(ofd1.FileName)))
            {
                // прочитать файл
                string file = File.ReadAllText(ofd1.FileName);


                List<Entity> ents = CreateRectFromText(file, 1);
                if (ents != null)
                {
                    acad_Func.add_Ents(ents, false);
                }
            }
        }
    }

    public BlockReference acadnet_Create_BlockReference(ObjectId id, Point3d pos, double
        rot, double sc)
    {
        
        try
        {
            
            BlockReference br = new BlockReference(pos, id);
            
            // Scaling is uniform on all three axes. Rotation is in radians, as AutoCAD expects.
            br.ScaleFactors = new Scale3d(sc, sc, sc);
            br.Rotation = rot;
            

            return br;
        }
        catch { return null; }

    }
#endif

    public void CREATE_BLOCK_ELEMNTS(ref List<Entity> ents, 
        string BlkName, Point3d pos, double scale)
    {
        try
        {
            ObjectId blockRefId;
            blockRefId = new ObjectId();
            
            acad_Func.acadnet_Blocks_AddByName_(BlkName, ref blockRefId, false);


            Autodesk.AutoCAD.ApplicationServices.Document doc =
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

            Autodesk.AutoCAD.DatabaseServices.Database db = doc.Database;

            acad_Func.acadnet_add_entity_to_DataBase(doc, db, BlkName, ents);



            BlockReference blkRef = null;


            blkRef = acadnet_Create_BlockReference(blockRefId, pos, 0, scale);




            if (blkRef != null) blkRef.Position = pos;


            

        }
        catch(System.Exception e) {
            System.Windows.Forms.MessageBox.Show("err = " + e.Message);
        }
    }

   


    [CommandMethod("PSM_SYSTEM_GET_FOLDERS")]
    public void getFolders() {
        
        string txt = "";
        string sourcePath = @"C:\";
        string[] f = Directory.GetDirectories(sourcePath);

        foreach (string s in f) {
            // Only the folder names directly under the drive root are listed, not their full
            // paths.
            txt = txt + Path.GetFileName(s) + "\r\n";            
        }

        System.Windows.Forms.Clipboard.SetText(txt);
        MessageBox.Show("Список папок в буфере обмена");
    }

    [CommandMethod("PSM_FILES_GET_NAMES")]
    public void getFilses()
    {

        string txt = "";

        System.Windows.Forms.FolderBrowserDialog fbd = new System.Windows.Forms.FolderBrowserDialog();
        if (fbd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
        {
            // файлы в папке
            string sourcePath = fbd.SelectedPath;
            // Only files directly in the chosen folder are listed. Subfolders are not searched.
            string[] f = Directory.GetFiles(sourcePath);
            foreach (string s in f)
            {
                txt = txt + System.IO.Path.GetFileName(s) + "\r\n";
            }
            if (txt != "") System.Windows.Forms.Clipboard.SetText(txt);
        }


        MessageBox.Show("Список файлов в буфере обмена");
    }

    [CommandMethod("PSM_SYSTEM_FILE_RENAME")]
    public void get_Files_rename() {
        FrmFile frm = new FrmFile();
        frm.ShowDialog();
    }


    [CommandMethod("PSM_KADASTR_POLY_BUFFER")]
    public void acad_comm_import_buffer() {
        string file = System.Windows.Forms.Clipboard.GetText();
        string key_col_id = "1 2 3 4 5";
        string names_col = "ТОЧКИ X Y";
        // The two key phrases are upper-cased and trimmed here, so they can be compared
        // case-insensitively against the clipboard text.
        string key_unique = "Государственный регистратор ФГИС ЕГРН".ToUpper().Trim();
        string key_unique_2 = "Перечень координат характерных".ToUpper().Trim();

        if (file != "") { 
       CreatePL_from_text(file, key_col_id, names_col, key_unique, key_unique_2, "");
        }
    }

 
    

/// <summary>
/// Tabs become spaces, then runs of spaces collapse to one. The loop repeats while any double space
/// remains, so long runs shrink in several passes.
/// </summary>
public string DelAllSpace(string s) {
        string ret = s;
        ret = ret.Replace("\t", " ");
        do
        {
            ret = ret.Replace("  ", " ");
        } while (ret.IndexOf("  ") != -1);
        return ret;
    }

    [CommandMethod("PSM_POLY_FROM_FILE_XY")]
    public void acad_comm_import_textfile_coordXY()
    {
        acad_comm_import_textfile_coord(true);
    }

    [CommandMethod("PSM_POLY_FROM_FILE_YX")]
    public void acad_comm_import_textfile_coordYX()
    {
        acad_comm_import_textfile_coord(false);
    }

    
}
