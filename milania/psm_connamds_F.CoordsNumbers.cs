/// <summary>
/// Визуальные команды
/// </summary>

using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using milevo;
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Kernel;
using obmevel.psm_knl.psm_Global;
using milania;

public partial class psm_connamds_F
{
#if PSM_REPEAT // repeated in psm_connamds_F.CadastreSlopes.cs, whose fuller copy is built
    [CommandMethod("PSM_MAKE_STRUCT_LINE")]
    public void acad_comm_make_str_line()
    {

        List<Entity> lst_ents_marks = get_user_ents("Укажите отметку");
        List<Entity> lst_ents = get_user_ents("Укажите полилинию");
        if (lst_ents_marks == null) return;
        if (lst_ents == null) return;



        // Entities of lst_ents other than polylines are skipped. Hit points are ordered by their
        // distance from the polyline start.
        foreach (Entity entityPL in lst_ents)
        {
            if (!(entityPL is Polyline)) continue;
            List<piket> lst_mk=new List<piket>();
            foreach (Entity entityMarker in lst_ents_marks)
            {
                Point3d p1 = new Point3d(0d, 0d, 0d);
                if (acad_Func.cross_ent_pnt(entityPL, entityMarker, ref p1))
                {
                    piket pik=new piket(p1.X,p1.Y, null,null,null,null, "", false);
                    Polyline pl = (entityPL as Polyline);
                    pik.StartLen = pl.GetDistAtPoint(new Point3d(pik.x, pik.y, 0.0d));
                    lst_mk.Add(pik);
                }
            }
            // Only more than two hits are drawn. Circle colours count up from index 1, so colour
            // shows the order of the hits along the line.
            if (lst_mk.Count> 2)
            {
            
                SortByLen(ref lst_mk,0,lst_mk.Count-1);
                int clrm=1;
                foreach (piket pik in lst_mk)
                {
                    Circle cir=new Circle();
                    cir.Center = new Point3d(pik.x,pik.y,0.0); ;
                    cir.Radius=0.2;
					cir.ColorIndex=clrm;
                    acad_Func.add_Ent(cir);
					clrm+=1;
                }
            }
        }



    }
#endif

     /// <summary>
     /// In-place quicksort by StartLen, ascending, over the inclusive range First..Last. The middle
     /// element is the pivot. The range must be non-empty.
     /// </summary>
     public void SortByLen(ref List<piket> elem, int First, int Last) 
     {
         piket height = elem[(First + Last) / 2];
         int i = First, size = Last;
         do
         {
             while (elem[i].StartLen < height.StartLen) i++;
             while (elem[size].StartLen > height.StartLen) size--;
             if (i <= size)
             {
                 piket buf = elem[i];
                 elem[i] = elem[size];
                 elem[size] = buf;
                 i++;
                 size--;
             }
         } while (i <= size);
         if (First < size) SortByLen(ref elem, First, size);
         if (i < Last) SortByLen(ref elem, i, Last);
     }
	




    [CommandMethod("PSM_SCALE_MAX_2")]
	public void acad_comm_ent_scale_max()
	{
		// Picks repeat until get_ent reports false in ret_cancel or returns no entity.
		while (true)
		{
            Entity ent = null;
			bool ret_cancel=false;
			milevo.acad_Func.get_ent("Укажите элемент",out ret_cancel, out ent);
			if (!ret_cancel) return;
			
			if (ent==null) return;
			
			milevo.acad_Func.SetScale_EntById(ent.ObjectId, 2, -1);
		}
		
	}
	
	
	[CommandMethod("PSM_SCALE_MIN_2")]
	public void acad_comm_ent_scale_min()
	{
		while (true)
		{
            Entity ent = null;
			bool ret_cancel=false;
			milevo.acad_Func.get_ent("Укажите элемент",out ret_cancel, out ent);
			if (!ret_cancel) return;
			
			if (ent==null) return;
			
			milevo.acad_Func.SetScale_EntById(ent.ObjectId, 0.5, -1);
		}
		
	}

    [CommandMethod("PSM_EXPORT_COORDS")]
    public void acad_comm_export_coords()
    {
		string export_coords="";
        bool ret_cancel=false;
        Entity selectEnt = null;

        milevo.acad_Func.get_ent("Укажите элемент",out ret_cancel, out selectEnt);
        if (!ret_cancel) 
        {
            return;
        }


			
        // Line and Face pass this check, but only Polyline vertices are written, so they produce
        // empty text and no file dialog.
        if (acad_entity_isCoors(selectEnt))
        {
            if (selectEnt is Polyline)
            {
                Polyline pl=selectEnt as Polyline;
                for (int i = 0; i <= pl.NumberOfVertices - 1; i++)
				{
						string _str=export_coords;
						// Writes one "X,Y" line per vertex. A closed polyline does not repeat its
						// first vertex.
						export_coords = _str+ pl.GetPoint2dAt(i).X.ToString() + ',' + pl.GetPoint2dAt(i).Y.ToString() + "\r\n";
				}

            }

            // An empty result skips the save dialog entirely.
            if (export_coords != "")
            {
                System.Windows.Forms.SaveFileDialog zapis = new System.Windows.Forms.SaveFileDialog();
                zapis.Filter = "(Текстовые файлы)|*.txt";

                System.Windows.Forms.DialogResult result = zapis.ShowDialog();
                if (result == System.Windows.Forms.DialogResult.OK)
                {
                    System.IO.File.WriteAllText(zapis.FileName, export_coords);

                }
            }
        }
    }


     public bool acad_entity_isCoors(Entity ent)
     {
         if (ent == null) return false;
         else return (ent is Line || ent is Polyline || ent is Face);
     }

     /// <summary>
     /// Aligns the text so it grows away from p toward the quadrant holding pt. If pt shares X or Y
     /// with p, no branch applies and the alignment is left as it was.
     /// </summary>
     public void selectPostxt(ref DBText txt, Point3d p, Point3d pt)
     {
         if (pt.X > p.X && pt.Y > p.Y)
         {
             txt.HorizontalMode = TextHorizontalMode.TextLeft;
             txt.VerticalMode = TextVerticalMode.TextBottom;
         }
         else if (pt.X < p.X && pt.Y > p.Y)
         {
             txt.HorizontalMode = TextHorizontalMode.TextRight;
             txt.VerticalMode = TextVerticalMode.TextBottom;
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




    /// <summary>
    /// Builds a cadastral number from a layer name. The text before the first '_' is dropped and
    /// the remaining parts are joined, then cut into 2, 2 and 7 characters plus the rest, separated
    /// by ':'. Example: "ZU_77_01_0001234_56" gives "7701000123456", then "77:01:0001234:56". Fewer
    /// than 11 joined characters throws, and the catch returns "ERROR_KADASTR_NUM[&lt;layer&gt;]".
    /// </summary>
    private string KAD_NUN(string s)
    {
        string nn = s;
        try
        {
            string[] can_str = nn.Split('_');
            string n1 = "";
            for (int i = 1; i < can_str.Length; i++)
            {
                n1 += can_str[i].ToString();
            }
            n1 = n1.Replace("_", "");

            nn = "";
            nn = n1[0].ToString() + n1[1].ToString() + " : ";
            nn = nn + n1[2].ToString() + n1[3].ToString() + " : ";
            for ( int i = 4; i < 11; i++)
            {
                nn = nn + n1[i].ToString(); ;
            }
            nn = nn + ":";
            for (int i = 11; i < n1.Length; i++)
            {
                nn = nn + n1[i].ToString();
            }
            // Removes the padding around the first two separators, and any spaces carried over
            // from the layer name.
            nn = nn.Replace(" ", "");
        }
        catch
        {
            nn = "ERROR_KADASTR_NUM[" + s + "]";
        }
        return nn;
    }

    [CommandMethod("PSM_MGGT_LOAD")]
    public void COMM_MGGT_LOAD()
    {
        FrmMggtConvert _frm = new FrmMggtConvert();
        _frm.Show();
    }
	
	[CommandMethod("PSM_KADASTR_GET_NUMS")]
    public void COMM_GET_KADATSR_NUMS()
	{
		List<Entity> lst_ents = new List<Entity>();
		acad_Func.get_Ents_criteria_type("INSERT", ref lst_ents);
		if (lst_ents == null) return;
		
		int aCount = 1;
		foreach (Entity ent in lst_ents)
		{
			string _kadastrNum = KAD_NUN(ent.Layer);
            DBText txt = new DBText();
            txt.SetDatabaseDefaults();
            Point3d pnt = acad_Func.get_ent_center(ent);
            txt.Position = pnt ;
			string _txtstr = _kadastrNum;
			// Failed numbers are shown in red (colour 1) with the raw layer name in front, so they
			// can be found on the drawing.
			if (_kadastrNum.IndexOf("ERROR_KADASTR_NUM") != -1)
			{
				_txtstr = ent.Layer + "[" + _kadastrNum + "]";
				txt.ColorIndex=1;
			}
			txt.Layer = ent.Layer;
            txt.TextString = _txtstr;
            acad_Func.add_Ent(txt);
			aCount += 1;
		}
	}
   

    public int GetStepNumCol()
    {
        // Settings are loaded once and cached in psm_Vars. Without them the numbering step is 1.
        if (psm_Vars.psmSettings == null)
        {
            psm_Vars.psmSettings = psm_function_system.sys_Load_Settings("3");
        }
        if (psm_Vars.psmSettings != null)
            return psm_Vars.psmSettings.StepNumCol;
        else
            return 1;

    }


    [CommandMethod("PSM_COL_ADD_NUM")]
    public void acad_comm_col_num_add()
    {
        int _step_num_col = GetStepNumCol();

		Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
		if (doc == null) return;
		
		Database db = doc.Database;

        // The outer loop asks for a new marker and start number after each run of leaders. An
        // empty marker or a cancelled prompt ends the command.
        while (true)
        {
		int ret_cancel = 0;
		string _marker="";
			string sval = "";
			ret_cancel = (int)milevo.acad_Func.get_str_2023("Нчальный маркер номера колодца", ref sval);
			if (ret_cancel != (int)PromptStatus.OK) return;
			if (sval.Trim() == "") return;
            _marker = sval;

		
			double dval=0;
			ret_cancel = (int)milevo.acad_Func.get_num_2023("Начать с номера",ref dval);
			if (ret_cancel != (int)PromptStatus.OK) return;

            int _num_col = 1;
            try
            {
                _num_col = (int)dval;   
            }
            catch
            {
                break;
            }

			

            Point3d pnt_1 = new Point3d(0d,0d,0d);
            Point3d pnt_2 = new Point3d(0d, 0d, 0d);
            
			
			// Cancelling either point ends this run only. Numbers advance by the configured step,
			// not by 1.
			while (true)
			{
			if (!acad_Func.get_pnt("Укажите позицию центра колодца", ref pnt_1))
				break;
	        if (!acad_Func.get_pnt("Укажите позицию полочки выноски с номером колодца", ref pnt_2))
				break;

				string _num_col_str=_marker+_num_col.ToString();
				
                MLeader mld = null;
                acad_Func.acadnet_add_MLeader(_num_col_str, pnt_1, pnt_2, ref mld, db, "psm_500", null);


                acad_Func.add_Ent(mld);
                _num_col+=_step_num_col;
			}
        }

    }




    #region PSM_KADASTR_POINTS
#if PSM_REPEAT // repeated in psm_connamds_F.CadastreSlopes.cs, whose fuller copy is built
    [CommandMethod("PSM_KADASTR_POINTS")]
    public void acad_comm_kadastr_pnt()
    {
		Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
		if (doc == null) return;
		
		Database db = doc.Database;
        
        string _marker = milevo.acad_Func.get_str("Маркер");
        int _num_pnt=(int)milevo.acad_Func.get_num("Начать с номера");
        

        //step int
        int _step_num = 1;
        
        int _zu_num=(int)milevo.acad_Func.get_num("НОМЕР ЗУ");

			while (true)
			{
				string _tableStr = "";
				Point3d pnt_1 = new Point3d(0d, 0d,0d);
				Point3d pnt_2 = new Point3d(0d, 0d,0d);

                List<Point3d> _pnts=new List<Point3d>();

                while (true)
                {
                bool isNumber = false;
				if(!acad_Func.get_pnt("укажите точку кадастра", ref pnt_1)) break;
				if (!acad_Func.get_pnt("укажите точку размещения текста", ref pnt_2))
				{
                    bool ret_cancel=false;
                    Entity ent = null;
                    acad_Func.get_ent("Укажите мультивыноску с номером точки", out ret_cancel, out ent);
                    if (!ret_cancel)
                    {
                        if (!acad_Func.get_pnt("укажите точку размещения текста", ref pnt_2))
				            return;
                    }
                    else
                    {
                        if (ent is MLeader)
                        {
                            string mldStr = (ent as MLeader).MText.Text;
                            string _numStr = "";
                            isNumber=true;

                            // Keeps only the characters that parse as single digits, so "т.12а3"
                            // yields "123". Numbering then continues from that value. With no
                            // digits, _num_pnt keeps its current value.
                            foreach (char _symbol in mldStr)
                            {
                                try
                                {
                                    int _intSymbol=int.Parse(_symbol.ToString());
                                    _numStr +=_intSymbol;
                                }
                                catch
                                {

                                }
                            }
                            if (_numStr != ""){
                                _num_pnt = int.Parse(_numStr);
                                
                            }
                            
                        }
                        else
                        {
                            if (!acad_Func.get_pnt("укажите точку размещения текста", ref pnt_2))
				                return;
                        }

                    }
				}




                string _name_pnt = _marker+_num_pnt.ToString();

                // A picked leader already carries the number, so no new leader is drawn, but the
                // point still goes into the table and the outline.
                if (!isNumber){
                    MLeader mld = null;
				    acad_Func.acadnet_add_MLeader(_name_pnt , pnt_1, pnt_2, ref mld, db, "psm_500", null);
				    acad_Func.add_Ent(mld);
                }
			


				// Y is written before X, so the table column headed "x" holds the drawing Y
				// (northing) and "y" holds the drawing X, matching the geodetic axis order.
				_tableStr += _name_pnt+ 
                    '\t' + string.Format("{0:#0.00}", pnt_1.Y)+
                    '\t' + string.Format("{0:#0.00}", pnt_1.X)+
                    '\n';
				
                _pnts.Add(pnt_1);
                _num_pnt += _step_num;
                }
				
				
                Polyline _pl_zu = null;
				string _tableStr_last="";

                if (_pnts.Count > 2)
                {
                    _pl_zu = new Polyline();
                    _pl_zu.SetDatabaseDefaults();
                    _pl_zu.ColorIndex = 77;
                    foreach (var item in _pnts)
                    {
                        // Inserting at index 0 reverses the pick order of the vertices. Area is
                        // unaffected.
                        _pl_zu.AddVertexAt(0, new Point2d(item.X, item.Y), 0, 0, 0);
                    }
                    _pl_zu.Closed = true;
                    double _S =_pl_zu.Area;
                    acad_Func.add_Ent(_pl_zu);
                    if (_S >0)
                    {

                        Point3d pnt_zu_1 = new Point3d(0d, 0d,0d);
				        Point3d pnt_zu_2 = new Point3d(0d, 0d,0d);
                        if (acad_Func.get_pnt("укажите 1 точку (ПОЗИЦИЯ ВЫНОСКИ ЗУ)", ref pnt_zu_1) &&
                            acad_Func.get_pnt("укажите 2 точку (ПОЗИЦИЯ ТЕКСТА ЗУ)", ref pnt_zu_2))
                        {
                        MLeader mld = null;
                        // The area is formatted to two decimals, e.g. 1234.5 becomes "1234.50".
                        // _zu_num advances only when this leader is actually placed.
                        _tableStr_last = "ЗУ" + _zu_num.ToString() + " ("+ string.Format("{0:#0.00}", _S) +" м2)";
                        acad_Func.acadnet_add_MLeader(_tableStr_last , pnt_zu_1, pnt_zu_2, ref mld, db, "psm_2000", null);
                        acad_Func.add_Ent(mld);
                        _zu_num +=1;
                        }

                    }
                }
                string _tableString_last = "";
                // Each picked parcel contributes one formatted layer number per line to the header
                // cell. The loop ends when get_ent reports false in ret_cancel.
                while (true)
                {
				    bool ret_cancel=false;
				    Entity ent = null;
				    acad_Func.get_ent("Укажите земельный участок", out  ret_cancel, out ent);
				    if(!ret_cancel) break;
                    _tableString_last += KAD_NUN(ent.Layer)+ "\r\n";
                }
                Point3d pnt_3 = new Point3d(0d, 0d, 0d);
				// Cancelling the table position ends the whole command, and the table for this
				// parcel is not drawn.
				if (!acad_Func.get_pnt("Укажите точку размещения таблицы", ref pnt_3)) break;
                acadnet_Add_Table(_tableStr, _tableString_last, pnt_3, _tableStr_last);


			}




    }
#endif


    public void SetCell(Table t,int row, int col, string val)
     {
        t.Cells[row, col].Value = val;
     }

#if PSM_REPEAT // repeated in psm_connamds_F.CadastreSlopes.cs, whose fuller copy is built
    /// <summary>
    /// Each line of s is "name\tY\tX\n", so the split always ends with an empty element, and the
    /// data loop stops at Length-2. Rows 1-3 are fixed: the parcel numbers, the coordinate headings
    /// and the parcel name. Points start at row 4 (_draw_string). Example: 3 points give 4 elements
    /// and NumRows 8, with data in rows 4-6 and the first point repeated in row 7.
    /// </summary>
    public void acadnet_Add_Table(string s, string Header, Point3d pnt, string NameZU)
    {
        string[] can_str = s.Split('\n');
        try
        {
            if (can_str.Length == 0) return;
        }
        catch { return; }

        Table table = new Table();
        table.SetDatabaseDefaults();


        table.IsHeaderSuppressed = true;
        table.Position=pnt;
        table.IsTitleSuppressed = true;
        table.NumColumns = 3;
		int _draw_string=4;
        table.NumRows = can_str.Length + _draw_string;
		
		string[] first_str = can_str[0].Split('\t');
		//header
		table.MergeCells(CellRange.Create(table,1, 1, 1, 2));
        SetCell(table, 1, 0, "Кадастровый номер земельного участка (в случае наличия)");
		if (Header !="")
		{
			SetCell(table, 1, 1, Header);
		}
		
		
		
		SetCell(table, 2, 0, "Координаты");
        SetCell(table, 2, 1, "x");
        SetCell(table, 2, 2, "y");
		
		table.MergeCells(CellRange.Create(table,3, 0, 3, 2));
		SetCell(table, 3, 0, NameZU);
		
		
		for (int itCan = 0; itCan <=can_str.Length-2; itCan++)
		{
			
			string[] _str = can_str[itCan].Split('\t');
			for (int itVal = 0; itVal < 3; itVal++)
			{
				SetCell(table, itCan+_draw_string, itVal, _str[itVal]);
				if (itCan == can_str.Length-2)
				{
					// Copies the first point into the last row so the coordinate list closes the
					// contour.
					SetCell(table, table.Rows.Count-1, itVal, first_str[itVal]);	
				}
				
			}
		}
        double _start_width = 30;

        table.SetColumnWidth(0, _start_width);
        table.SetColumnWidth(1, _start_width);
        table.SetColumnWidth(2, _start_width);

        acad_Func.add_Ent(table);
    }
#endif

    #endregion



   #region PSM_TXT_INCREMENT

	
	[CommandMethod("PSM_TXT_INC")]
    public void acad_comm_text_increment()
    {


        string _marker = milevo.acad_Func.get_str("Маркер(необязательно):");
        double _height = milevo.acad_Func.get_num("Высота текста");
        if(_height <= 0) return;
        int _start_int = (int)milevo.acad_Func.get_num("Начать с номера");
        int _step_int = (int)milevo.acad_Func.get_num("Укажите шаг следования");
        if (_step_int == 0) return;

        Point3d pnt_1 = new Point3d(0d, 0d, 0d);
        while (true)
        {
            if (!acad_Func.get_pnt("укажите точку размещения", ref pnt_1))
                return;
            DBText acadText = new DBText();
            acadText.SetDatabaseDefaults();
            acadText.Position = new Point3d(pnt_1.X, pnt_1.Y, 0.0d); //use WCS coordinates
            string _mark = "";
            if (_marker.Trim() != "") _mark = _marker + "-";
            acadText.TextString = _mark+_start_int.ToString();
            acadText.Height = _height;
            acad_Func.add_Ent(acadText);
            _start_int+=_step_int;
        } 

    }


	
	
#if PSM_REPEAT // repeated in psm_connamds_F.CadastreSlopes.cs, whose fuller copy is built
	[CommandMethod("PSM_BERG")]
    public void acad_comm_berg()
	{
		double _step = 1;
		_step = milevo.acad_Func.get_num("Укажите шаг");
		// A zero step would divide by zero further down, so it falls back to 1.
		if(_step == 0) _step = 1;
		
		
		
        Polyline pl1 = milevo.acad_Func.get_pl("Укажите полилинию верха откоса");
		if (pl1 == null) return;
		
		
		Polyline pl2 = milevo.acad_Func.get_pl("Укажите полилинию подошвы откоса");
		if (pl2 == null) return;
		
		double _k2=0;
		double _k1=0;
		Point3d _p1=new Point3d(0.0d,0.0d,0.0d);
		Point3d _p2=new Point3d(0.0d,0.0d,0.0d);
		
		List<Entity> _lst_curvs=null;
		
        while (true)
        {
		double _interval_1=0;
		double _interval_2=0;
		Point3d _pp1 = new Point3d(0d, 0d, 0d);
        Point3d _pp2 = new Point3d(0d, 0d, 0d);
        Point3d _pp3 = new Point3d(0d, 0d, 0d);
        Point3d _pp4 = new Point3d(0d, 0d, 0d);
		if(!acad_Func.get_pnt("Укажите 1 точку верхнего интервала", ref _pp1)) return;
		if(!acad_Func.get_pnt("Укажите 2 точку верхнего интервала", ref _pp2)) return;
		if(!acad_Func.get_pnt("Укажите 1 точку нижнего интервала", ref _pp3)) return;
		if(!acad_Func.get_pnt("Укажите 2 точку нижнего интервала", ref _pp4)) return;
		bool _revers_1=false;
		bool _revers_2=false;
		try
		{
			bool isCtrl1=Get_ControlPoint(pl1, ref _pp1, ref _pp2,ref _interval_1, ref _revers_1);
			if(!isCtrl1) break;
			
			bool isCtrl2=Get_ControlPoint(pl2, ref _pp3, ref _pp4,ref _interval_2, ref _revers_2);
			if(!isCtrl2) break;
			
			double _curv_key_1=pl1.GetDistAtPoint(_pp1);
			double _curv_key_2=pl2.GetDistAtPoint(_pp3);
			
			
			// The upper interval is cut into whole steps, and the lower interval is divided into
			// the same count so that strokes pair up. Example: upper 10.5 with step 1 gives _k2 =
			// 10; a lower interval of 8 gives _k1 = 0.8.
			_k2 =(int)(_interval_1/_step);
			_k1 =(double)(_interval_2/_k2);
			
			
			if(_lst_curvs == null)
				_lst_curvs=new List<Entity>();
			else
				_lst_curvs.Clear();

			_p1 = _pp1;
			_p2 = _pp3;
            double _allLayers = milevo.acad_Func.get_num("Начать 1 с длинного штриха или 0 - с короткого:");
            int _counterInt = (_allLayers == 0 ? 0 : 1);
            _allLayers = _counterInt;
            bool _allLayers_2 = _allLayers == 1;
			// The bound is inclusive, so _k2 + 1 strokes are drawn, covering both ends of the
			// interval.
			for(int i=0; i<=_k2;i++)
			{
				
				Line ln = new Line(_p1, _p2);
                // Every other stroke is cut back to its midpoint, alternating long and short
                // strokes. The user's answer chooses which comes first: 0 gives short, anything
                // else gives long.
                if (!_allLayers_2)
                {
                    Point3d _pnt1=acad_Func.get_ent_center(ln);
                    ln.EndPoint = _pnt1;
                }
                _allLayers_2 = !_allLayers_2;

                _lst_curvs.Add(ln);
				
				

				// A reversed pick walks toward the start of the polyline, because p1 and p2 are
				// not swapped.
				if(_revers_1)
					_curv_key_1 -=_step;
				else
					_curv_key_1 +=_step;

				if(_revers_2)
					_curv_key_2 -=_k1;
				else
					_curv_key_2 +=_k1;
				// Past the end of a polyline GetPointAtDist throws. The previous points are then
				// kept, so the final step after the last stroke does no harm.
				try
				{
					_p1 = pl1.GetPointAtDist(_curv_key_1);
					_p2 = pl2.GetPointAtDist(_curv_key_2);
				}
				catch
				{
					
				}
				
			}
			 
            acad_Func.add_Ents(_lst_curvs, false);
			
		}
		catch(System.Exception ex)
		{
			MessageBox.Show(ex.Message);
			break;
		}
        }
	}
#endif
		

    /// <summary>
    /// Reports in interval the length of the polyline between p1 and p2, and in revers whether p2
    /// lies before p1. Returns false for a zero-length interval or when GetDistAtPoint throws, such
    /// as for a point not on the curve. The picked points themselves are left unchanged.
    /// </summary>
    public bool Get_ControlPoint(Polyline pl,ref Point3d p1, ref Point3d p2, ref double interval, ref bool revers)
    {
        try
        {
            double curv_start = pl.GetDistAtPoint(p1);
            double curv_end = pl.GetDistAtPoint(p2);
            interval=curv_end - curv_start;
			if (interval == 0) return false;
            if (interval < 0)
            {
                curv_start = pl.GetDistAtPoint(p2);
                curv_end = pl.GetDistAtPoint(p1);
                interval = curv_end - curv_start;
				if (interval == 0) return false;
                revers = true;
            }
            
            if (interval > 0) 
            {
                return true;
            }
			
            return false;

        }
        catch
        {
            return false;
        }
    }



	#endregion

	[CommandMethod("PSM_COLS_TEST")]
    public void acad_comm_import_textfile_01()
    {
        System.Windows.Forms.OpenFileDialog ofd = new System.Windows.Forms.OpenFileDialog();

        string path = @"I:\Проект-Север\_PROJECT_CIVIL\Автоматизация REVIT";
        // The preset folder is used only when it exists. Otherwise the dialog opens at its default
        // location.
        if (System.IO.Directory.Exists(path)) ofd.InitialDirectory = path;

        if (ofd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
        {
            if ((ofd.FileName != "") && (System.IO.File.Exists(ofd.FileName)))
            {
                string _fileText = System.IO.File.ReadAllText(ofd.FileName);
                List<Entity> ent_to_add = CreateRectFromText(_fileText, 1);
                if (ent_to_add != null)
                {
                    acad_Func.add_Ents(ent_to_add, false);
                }

            }
        }

    
    }

	    /// <summary>
	    /// Applies a uniform scale on all three axes. Returns null if the reference cannot be
	    /// constructed.
	    /// </summary>
	    public BlockReference acadnet_Create_BlockReference(ObjectId id, Point3d pos, double rot, double sc)
        {
		    try
		    {
					    BlockReference acadBlkRef = new BlockReference(pos, id)
					    {
						    ScaleFactors = new Scale3d(sc, sc, sc),
						    Rotation = rot
					    };
				return acadBlkRef;
			    }
			    catch
			    {
				    return null;
			    }
        }



    public void CREATE_BLOCK_ELEMENTS(ref List<Entity> ents, string BlkName, Point3d pos, double scale)
    {
        try
        {
            ObjectId id;
            id = new ObjectId();

            acad_Func.acadnet_Blocks_AddByName_(BlkName, ref id, false);
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            acad_Func.acadnet_add_entity_to_DataBase(doc, db, BlkName, ents);
            BlockReference bl = acadnet_Create_BlockReference(id, pos, 0, scale);
            if (bl != null)
            {
                bl.Position = pos;
            }
        }
        catch (System.Exception ex)
        {
            MessageBox.Show("err = " + ex.Message);

        }
    }
}
