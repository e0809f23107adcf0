/*
 * Adds AutoCAD commands and helper routines. The constructor loads stamps and settings into the
 * shared psm_Vars state. The methods collect model-space entities, copy layer, text-style and
 * block definitions between databases, test random lines against a picked polyline, snap line ends
 * to a circle centre, label a route and its end pits with text and multileaders, and split names
 * into text and a trailing number. Each method that reads or writes a Database opens its own
 * transaction and commits it before returning. Picking and adding entities go through shared
 * acad_Func helpers.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Microsoft.Win32;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.ApplicationServices.Core;

using obmevel.psm_knl;
using milevo;
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_Kernel;
using psm_data_panshet;
using milania;


[assembly: CommandClass(typeof(psm_connamds_F))]

public partial class psm_connamds_F
{
	string oldPath;
	private string ref_files = "";
	/// <summary>
	/// Stamps load outside the try, so a failure there reaches the constructor. Any exception while
	/// loading settings is swallowed, and psmSettingsUsers keeps whatever state it reached.
	/// </summary>
	public void app_init()
	{
		psm_Vars.oSHT = psm_function_system.sys_load_oShtamps();
		try
		{
			if (psm_Vars.psmSettings == null)
			{
				// The main settings load only while psm_Vars holds none, so later instances reuse
				// the loaded value.
				psm_Vars.psmSettings = psm_function_system.sys_Load_Settings("1");
			}
			psm_Vars.psmSettingsUsers = psm_function_system.sys_Load_Settings_Other();
			// Putting the main settings at index 0 places them ahead of the other users' entries
			// in the list.
			psm_Vars.psmSettingsUsers.Insert(0, psm_Vars.psmSettings);
		}
		catch (System.Exception)
		{
		}
	}

	/// <summary>
	/// Each construction reruns app_init, so stamps and the other users' settings are reloaded
	/// whenever an instance is made.
	/// </summary>
	public psm_connamds_F()
    {
		app_init();
	}

	/// <summary>
	/// Scans the working database's model space. "BLOCK" collects block references and "HATCH"
	/// collects hatches. Any other name, or null, gives an empty list. Entities are opened
	/// read-only inside a transaction that is committed before the list is returned.
	/// </summary>
	public List<Entity> get_elems(string CLASSNAME)
	{
		List<Entity> list = new List<Entity>();
		Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
		Database p_db = HostApplicationServices.WorkingDatabase;
		using (Transaction acTrans = p_db.TransactionManager.StartTransaction())
		{
			BlockTableRecord block = (BlockTableRecord)acTrans.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(p_db), OpenMode.ForRead);
			foreach (ObjectId id in block)
			{
				Entity ent = (Entity)acTrans.GetObject(id, OpenMode.ForRead);
				string text = CLASSNAME;
				if (text != null)
				{
					if (!(text == "BLOCK"))
					{
						if (text == "HATCH" && ent is Hatch)
						{
							list.Add(ent as Hatch);
						}
					}
					else if (ent is BlockReference)
					{
						list.Add(ent as BlockReference);
					}
				}
			}
			acTrans.Commit();
			return list;
		}
	}

	/// <summary>
	/// Builds a blue-to-red spectrum by stepping i from 0 to 1024. Green rises against full blue,
	/// then blue falls, then red rises, then green falls. Colours are (r, g, b). For count = 5,
	/// step is 256 and i = 0, 256, 512, 768, 1024 gives (0,0,255), (0,255,255), (0,255,0),
	/// (255,255,0), (255,0,0).
	/// </summary>
	public Color[] ColorLine(int count)
	{
		int end = 1024;
		// The step is rounded down, so the loop can visit more positions than count: count = 100
		// gives step 10 and 103 positions. The write past the array end throws, and the catch ends
		// the loop with the first count colours kept.
		int step = end / (count - 1);
		int current = 0;

		Color[] colors = new Color[count];
		try
		{


			for (int i = 0; i <= end; i += step)
			{
				if (i >= 0 && i <= 255)
				{
					colors[current] = Color.FromArgb(0, i, 255);
				}
				if (i >= 256 && i <= 511)
				{
					colors[current] = Color.FromArgb(0, 255, 511 - i);
				}
				if (i >= 512 && i <= 767)
				{
					colors[current] = Color.FromArgb(i - 512, 255, 0);
				}
				if (i >= 768 && i <= 1024)
				{
					// The -1 gives g = 255 at i = 768, matching the end of the previous band. The
					// clamp handles i = 1024, where g would be -1.
					int g = (1024 - i) - 1;
					if (g < 0)
					{
						g = 0;
					}
					colors[current] = Color.FromArgb(255, g, 0);
				}
				current++;
			}
		}
		catch
		{
		}
		return colors;
	}

	/// <summary>
	/// Asks the user to pick an entity. For a polyline, it makes 10000 random lines with integer
	/// endpoints in 0..999, reports how many meet the polyline, and adds every line plus one marker
	/// circle per intersection point to the drawing.
	/// </summary>
	[CommandMethod("PSM_TEST_CROSS")]
	public void acad_test_crossing()
	{
		Random r = new Random();
		int count = 10000;
		Entity ax = null;
		bool flag = false;
		acad_Func.get_ent("Select obj", out flag, out ax);
		if (flag)
		{
			if (ax is Autodesk.AutoCAD.DatabaseServices.Polyline)
			{
				List<Entity> ents = new List<Entity>();
				int val = 1000;
				for (int i = 0; i < count; i++)
				{
					double x1 = r.Next(val);
					double y1 = r.Next(val);
					double x2 = r.Next(val);
					double y2 = r.Next(val);
					Point3d pt1 = new Point3d(x1, y1, 0.0);
					Point3d pt2 = new Point3d(x2, y2, 0.0);
					Autodesk.AutoCAD.DatabaseServices.Line line1 = new Autodesk.AutoCAD.DatabaseServices.Line(pt1, pt2);
					ents.Add(line1);
				}

				List<Entity> cirs = new List<Entity>();

				// FindAll uses Intersect as its predicate. Intersect also fills cirs, so the
				// marker circles are collected in the same pass.
				List<Entity> cros = ents.FindAll(x => {return Intersect(ax, x, cirs); } );
				MessageBox.Show("cros.Count = " + cros.Count);
				ents.AddRange(cirs);
				acad_Func.add_Ents(ents);
			}
		}
	}

	/// <summary>
	/// ExtendThis lets e1 count as extended for the test while e2 is taken as drawn. Each point
	/// found adds a circle of radius 0.5 in colour index 1 to ents. The result tells whether any
	/// point was found.
	/// </summary>
	public bool Intersect(Entity e1, Entity e2,List<Entity> ents)
    {
		Point3dCollection pts = new Point3dCollection();
		e1.IntersectWith(e2, Autodesk.AutoCAD.DatabaseServices.Intersect.ExtendThis, pts, IntPtr.Zero, IntPtr.Zero);
		
		if (pts.Count > 0)
		{
			foreach (Point3d pt in pts)
			{
				Circle cir = new Circle();
				cir.Center = pt;
				cir.Radius = 0.5;
				cir.ColorIndex = 1;
				ents.Add(cir);
			}
		}

		return pts.Count > 0;
	}

	[CommandMethod("PSM_CELL_SHOW")]
	public void acad_comm_cell_show()
	{
		try
		{
			// The window opens only when SvTrasses exists and holds at least one item. Errors
			// while creating or showing it are swallowed.
			if (psm_Global.psm_Vars.SvTrasses == null) return;
			if (psm_Global.psm_Vars.SvTrasses.Count == 0) return;

			Frm_Remote_IDs frm = new Frm_Remote_IDs();
			frm.Show();
		}
		catch { }		
	}

	/// <summary>
	/// Collects every TEXT entity and reports the count. It then maps each position to a 10 x 10
	/// grid cell by dividing X and Y by 10 and truncating, so (123.7, 45.2) becomes (12, 4).
	/// Because sqrs is a set, texts sharing a cell add one entry.
	/// </summary>
	public void acad_comm_text_dbl_delete()
    {
		List<Entity> ents=new List<Entity>();
		acad_Func.get_Ents_criteria_type("TEXT", ref ents);
		MessageBox.Show("Найдено текстов: " + ents.Count + " шт.");

		dels.Clear();
		// Returning here keeps ents[0] from being read on an empty list.
		if (ents.Count == 0) return;
		Point3d pt = (ents[0] as DBText).Position;
		Point2d pt2;



		Point3d p;
		foreach (var e in ents)
		{
			DBText t=e as DBText;
			p = t.Position;
			pt2 = new Point2d((int)(p.X / 10), (int)(t.Position.Y / 10));
			sqrs.Add(pt2);
		}

		foreach (Point2d sqr in sqrs)
        {

        }
	}

	/// <summary>
	/// Returns every entity of the picked entity's DXF type on its layer. The result is null when
	/// nothing was picked, which differs from an empty list.
	/// </summary>
	public List<Entity> get_user_ents(string msg)
    {
		Entity ent = null;
		bool flag = false;
		acad_Func.get_ent(msg, out flag, out ent);
		if (!flag) return null;
		List<Entity> selected_ents = new List<Entity>();
		string layer = ent.Layer;
		acad_Func.get_Ents_criteria_type_layer(ent.GetRXClass().DxfName, layer, ref selected_ents);
		return selected_ents;
	}

	//метод определяющий лежат ли LINE0 и LINE1 в круге Round
	//и перемещающий их вывед в центр круга
	public bool IsShod( Line L1,  Line L2,   Circle cir)
	{
		//получаем исходныее точки

		Point3d LP1_1 = L1.StartPoint;  //линия 1 точка 1
		Point3d LP1_2 = L1.EndPoint;    //линия 1 точка 2
		Point3d LP2_1 = L2.StartPoint;  //линия 2 точка 1
		Point3d LP2_2 = L2.EndPoint;    //линия 2 точка 2

		// Moved ends receive a point with Z = 0, whatever the circle's elevation.
		Point3d LP_c = new Point3d(cir.Center.X, cir.Center.Y, 0);
		int procentPlus = 2;// децент на который допускаем увеличить круг

		//содержится ли круг хотя бы одна пара точек
		if (PntInRound(LP1_1, cir, procentPlus) && PntInRound(LP2_1, cir, procentPlus))  //м/д линия1.1 - линия2.1
		{
			// The bool chooses the end to move: true goes with a start point that was tested,
			// false with an end point. Pairs are tried in order, and only the first matching pair
			// is moved.
			acad_Func.SetPoint_Line_ByID(L1.ObjectId, LP_c, true);
			acad_Func.SetPoint_Line_ByID(L2.ObjectId, LP_c, true);
			return true;
		}
		if (PntInRound(LP1_1, cir, procentPlus) && PntInRound(LP2_2, cir, procentPlus))  //м/д линия1.1 - линия2.2
		{
			acad_Func.SetPoint_Line_ByID(L1.ObjectId, LP_c, true);
			acad_Func.SetPoint_Line_ByID(L2.ObjectId, LP_c, false);
			return true;
		}
		if (PntInRound(LP1_2, cir, procentPlus) && PntInRound(LP2_1, cir, procentPlus))   //м/д линия1.2 - линия2.1
		{
			acad_Func.SetPoint_Line_ByID(L1.ObjectId, LP_c, false);
			acad_Func.SetPoint_Line_ByID(L2.ObjectId, LP_c, true);
			return true;
		}
		if (PntInRound(LP1_2, cir, procentPlus) && PntInRound(LP2_2, cir, procentPlus))   //м/д линия1.2 - линия2.2
		{
			acad_Func.SetPoint_Line_ByID(L1.ObjectId, LP_c, false);
			acad_Func.SetPoint_Line_ByID(L2.ObjectId, LP_c, false);
			return true;
		}
		return false;
	}

	//метод опр. лежит ли точка входит в круг с учётом доп. (%) для контроля
	public bool PntInRound(Point3d pnt2d, Circle cir, int procentPlus)
	{
		//мы исходим с того что pnt2d всегда равна 0 по z 
		double RH = (cir.Radius + ((cir.Radius * procentPlus) / 100));//radius + 2% = сам круг + возможное отклонение
		// With radius 10 and procentPlus 2 the limit is 10.2. The test is strict, so a point
		// exactly 10.2 away is outside. DistanceTo uses Z as well, so any Z offset adds to the
		// distance.
		return cir.Center.DistanceTo(pnt2d) < RH;
	}

	/// <summary>
	/// For an ellipse, the major radius stands in for r. Any entity other than a circle, ellipse or
	/// arc leaves both ref values unchanged, so callers should preset them.
	/// </summary>
	public void getDataLine2( Entity ent, ref double r, ref Point3d pnt)
	{
		if (ent is Circle) { r = (ent as Circle).Radius; pnt = (ent as Circle).Center; }
		if (ent is Ellipse) { r = (ent as Ellipse).MajorRadius; pnt = (ent as Ellipse).Center; }
		if (ent is Autodesk.AutoCAD.DatabaseServices.Arc) { r = (ent as Autodesk.AutoCAD.DatabaseServices.Arc).Radius; pnt = (ent as Autodesk.AutoCAD.DatabaseServices.Arc).Center; }
	}

	/// <summary>
	/// Att is prepended to the name: Att "X_" with bName "A" looks up "X_A". id is written only
	/// when the block exists.
	/// </summary>
	public bool acadnet_block_getbyName(string bName, Database db, ref ObjectId id, string Att)
	{
		bool isExists = false;
		using (Transaction myTransaction = db.TransactionManager.StartTransaction())
		{
			BlockTable bt = (BlockTable)myTransaction.GetObject(db.BlockTableId, OpenMode.ForRead);
			string key = Att + bName;
			if (bt.Has(key))
			{
				isExists = true;
				id = bt[key];
			}
			myTransaction.Commit();
		}
		return isExists;
	}

	/// <summary>
	/// Makes one pass and erases every block definition that is not a layout and has no reference
	/// ids. The IsLayout test keeps model and paper space.
	/// </summary>
	public void acadnet_block_clear(Database db)
	{
		using (Transaction myTransaction = db.TransactionManager.StartTransaction())
		{
			BlockTable bt = (BlockTable)myTransaction.GetObject(db.BlockTableId, OpenMode.ForWrite);
			foreach (ObjectId id in bt)
			{
				BlockTableRecord btr = myTransaction.GetObject(id, OpenMode.ForWrite) as BlockTableRecord;
				if (btr.GetBlockReferenceIds(false, false).Count == 0 && !btr.IsLayout) btr.Erase();
			}
			myTransaction.Commit();
		}
	}

	/// <summary>
	/// Adds every layer name in db to NewNames. Names already present are not duplicated. With
	/// Add_ListLayer, names gathered from one database can be created in another.
	/// </summary>
	public void Fill_ListLayer(Database db, ref  System.Collections.Generic.HashSet<string> NewNames)
	{
		using (Transaction myTransaction = db.TransactionManager.StartTransaction())
		{
			LayerTable sourceLayerTable = (LayerTable)myTransaction.GetObject(db.LayerTableId, OpenMode.ForWrite);
			foreach (ObjectId layerId in sourceLayerTable)
			{
				LayerTableRecord layerRecord = myTransaction.GetObject(layerId, OpenMode.ForWrite) as LayerTableRecord;
				NewNames.Add(layerRecord.Name);
			}
			myTransaction.Commit();
		}
	}
	/// <summary>
	/// Creates a layer with default properties for each name db lacks. Existing layers are left
	/// untouched.
	/// </summary>
	public void Add_ListLayer(Database db,   System.Collections.Generic.HashSet<string> NewNames)
	{
		using (Transaction myTransaction = db.TransactionManager.StartTransaction())
		{
			
			LayerTable sourceLayerTable = (LayerTable)myTransaction.GetObject(db.LayerTableId, OpenMode.ForWrite);
			foreach (string layerId in NewNames)
			{
				if (!sourceLayerTable.Has(layerId))
				{
					LayerTableRecord LayerRecord = new LayerTableRecord();
					LayerRecord.Name = layerId;
					if (!sourceLayerTable.IsWriteEnabled)
						sourceLayerTable.UpgradeOpen();
					sourceLayerTable.Add(LayerRecord);
					myTransaction.AddNewlyCreatedDBObject(LayerRecord, true);
				}
			}
			myTransaction.Commit();
		}
	}

	/// <summary>
	/// Collects a clone of each text style in db. It shows one message box per style, then one
	/// listing all styles in tss, including any entries the caller added before.
	/// </summary>
	public void acadnet_getList_TT(Database db, ref List<TextStyleTableRecord> tss)
	{
		using (Transaction myTransaction = db.TransactionManager.StartTransaction())
		{
			TextStyleTable sourceStyleTable = (TextStyleTable)myTransaction.GetObject(db.TextStyleTableId, OpenMode.ForRead, false);
			foreach (ObjectId textStyleId in sourceStyleTable)
			{
				TextStyleTableRecord textStyleRecord = (TextStyleTableRecord)myTransaction.GetObject(textStyleId, OpenMode.ForRead, false);
				if (sourceStyleTable.Has(textStyleRecord.Name))
				{
					MessageBox.Show("tsr.Name = " + textStyleRecord.Name);
					// Storing clones keeps the returned records separate objects from the records
					// owned by db's table.
					tss.Add((TextStyleTableRecord)textStyleRecord.Clone());
				}
			}
			myTransaction.Commit();
		}
		{
			string msg = "";
			foreach (var tsr in tss)
			{
				msg += tsr.Name + '\n'; 
			}
			MessageBox.Show("текстовые стили" + msg);
		}
	}

	/// <summary>
	/// Skips blank names and names db already has. The record object itself is added to the table,
	/// so each must be a new object, such as a clone from acadnet_getList_TT.
	/// </summary>
	public void Add_ListTT(Database db, System.Collections.Generic.HashSet<TextStyleTableRecord> tss)
	{
		using (Transaction myTransaction = db.TransactionManager.StartTransaction())
		{
			TextStyleTable sourceStyleTable = (TextStyleTable)myTransaction.GetObject(db.TextStyleTableId, OpenMode.ForWrite);
			foreach (TextStyleTableRecord tsr in tss)
			{
				if (tsr.Name.Trim() != "" && !sourceStyleTable.Has(tsr.Name))
				{
					if (!sourceStyleTable.IsWriteEnabled)
						sourceStyleTable.UpgradeOpen();
					sourceStyleTable.Add(tsr);
					myTransaction.AddNewlyCreatedDBObject(tsr, true);
				}
			}
			myTransaction.Commit();
		}
	}

	/// <summary>
	/// Appends every named block definition in Sourcedb to ids, skipping anonymous blocks and
	/// layouts. Entries already in ids are kept.
	/// </summary>
	public void GET_BLOCK_IDS(ref  ObjectIdCollection ids, Database Sourcedb)
	{

	using (Transaction myTransaction = Sourcedb.TransactionManager.StartTransaction())
	{
		BlockTable sourceBlockTable = (BlockTable)myTransaction.GetObject(Sourcedb.BlockTableId, OpenMode.ForRead, false);
		foreach (ObjectId blockId in sourceBlockTable)
		{
			BlockTableRecord btr = (BlockTableRecord)myTransaction.GetObject(blockId, OpenMode.ForRead, false);
					if (!btr.IsAnonymous && !btr.IsLayout)
					{
						ids.Add(blockId);
					}
					btr.Dispose();
		}
		myTransaction.Commit();
	}
	}

	//вот здесь решили  что уточняющую выноску будет выполнять метод котлована
	public static  void KOLTLOVAN_INFO_TOPLAN(Trassa t)
	{
		// Runs only with an active document, a non-null route, both end objects filled by
		// GetMaxAndMinKotlovan, and an axis entity found by handle.
		Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
		if (doc == null) return;
		if (t != null)
		{

			ObjPoverh pbeg = null;
			ObjPoverh pend = null;
			if (t.GetMaxAndMinKotlovan(ref pend, ref pbeg))
			{
				Entity ent = null;
				acad_Func.get_obj_ByHandle(t.AXE.ID, doc, ref ent);
				if (ent != null)
				{

					Point3d pttxt, ptml;
					pttxt = acad_Func.get_ent_center(ent);

					// The length is the middle of pend's profile span divided by ms.x, minus
					// DXgnb1. With x = 100, base.x = 140, ms.x = 2 and DXgnb1 = 5: (100 + 20) / 2
					// - 5 = 55.
					double ww = pend.ProfPos.x;
					double dl = (pend.ProfPos.GetBase().x - pend.ProfPos.x);
					double aa = (ww + dl / 2) / t.ms.x;
					double bb = aa - t.DXgnb1;

					DBText dBText = new DBText();
					dBText.Position = pttxt;
					// Rounding to one decimal and replacing a comma with a point keeps the text
					// the same under decimal-comma cultures.
					dBText.TextString = t.SolutionName + '\t' + Math.Round(bb, 1).ToString().Replace(",", ".") + " м";
					acad_Func.add_Ent(dBText);

					{
						string txt = "Методом ГНБ - " + Math.Round(bb, 1).ToString().Replace(",", ".") + " м";
						// The leader's text point sits 30 right of and 20 above the arrow point at
						// the axis centre.
						ptml = new Point3d(pttxt.X + 30, pttxt.Y + 20, 0);
						string sttyle = "psm_500";
						MLeader ml = null;
						acad_Func.acadnet_add_MLeader(txt, pttxt, ptml, ref ml, doc.Database, sttyle);
						if (ml != null) acad_Func.add_Ent(ml);

						// pbeg gets the "Рабочий" label and pend gets "Приемный". DraML_kotlovan
						// skips either one when it is null or IsCotlovan returns false.
						DraML_kotlovan(pbeg, doc, "Рабочий", sttyle);
						DraML_kotlovan(pend, doc, "Приемный",sttyle);

					}
				}
			}
		}
	}

	/// <summary>
	/// Draws a three-line leader at the centre of pov's axis entity: suff, "котлован", and the size
	/// 2.0 x Hpodval x 2.0 with a decimal point. Nothing is drawn when pov is null, IsCotlovan is
	/// false or the handle finds no entity.
	/// </summary>
	public static void DraML_kotlovan(ObjPoverh pov, Autodesk.AutoCAD.ApplicationServices.Document doc, string suff, string StName)
    {
		if (pov != null )
		{
			if (pov.IsCotlovan())
			{
				Entity ent = null;
				acad_Func.get_obj_ByHandle(pov.AXE.ID, doc, ref ent);
				if (ent != null)
				{
					Point3d pttxt, ptml;
					pttxt = acad_Func.get_ent_center(ent);
					ptml = new Point3d(pttxt.X + 30, pttxt.Y + 20, 0);
					MLeader ml = null;

					string text = suff + '\n' + "котлован" + '\n' + "2.0х" + pov.Hpodval.ToString().Replace(",", ".") + "x2.0(ДxГхШ)";
					acad_Func.acadnet_add_MLeader(text, pttxt, ptml, ref ml, doc.Database, StName);
					if (ml != null) acad_Func.add_Ent(ml);
				}
			}
		}
    }

	public piket GetConnect(Net_Node n, Point3d pos)
	{
		bool flag;
		Entity ent;
		acad_Func.get_ent("Укажите номер подключения", out flag, out ent);
		if (!flag) return null;
		int index = 0;
		// The text is read as a 1-based index into n.connts. A non-text pick skips this check and
		// leaves index at 0, so index - 1 is -1.
		if (ent is DBText && !int.TryParse((ent as DBText).TextString.Trim(), out index))
			return null;
		// Any exception while reading the connection returns null instead of reaching the caller.
		// The result uses pos for X and Y and is returned only after the user presses OK.
		try
		{
			piket res = new piket(pos.X, pos.Y, new psm_Kernel.descrH(n.connts[index - 1].h1.H, ""), new psm_Kernel.descrH(n.connts[index - 1].sec.x, ""), null, null, "", false);
			string msg = "Принять отметку подключения " + index + "?" + '\n' + n.connts[index - 1].h1.H.ToString();
			if (MessageBox.Show(msg, "ПС Профиль", MessageBoxButtons.OKCancel) == DialogResult.OK)
				return res;
			return null;
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// True only when PrTrasses exists and is non-empty. The message appears only if ShowErrMsg is
	/// set, and an exception gives false with no message.
	/// </summary>
	public bool CONTROL_TRASSA(bool ShowErrMsg = true)
	{
		try
		{
			bool ok = psm_Vars.PrTrasses != null;
			if (ok) ok = psm_Vars.PrTrasses.Count > 0;
			if (ShowErrMsg)                         
				if (!ok)
				MessageBox.Show("Ошибка 8: Проектируемые трассы не загружены в ПС Профиль");
			return ok;
		}
		catch { return false; }
	}

	/// <summary>
	/// Returns the trailing digits as a number, so "A12" gives 12. A string of digits only, or
	/// one without trailing digits, gives -1.
	/// </summary>
	public int GetNumRight(string txt)
    {
		string tr = "";
		for (int i = txt.Length - 1; i >= 0; i--)
        {
			int ind=0;
            // Each character is parsed alone, so a sign or space ends the digit run.
            if (int.TryParse(txt[i].ToString(),out ind))
            {
				tr = ind.ToString() + tr;
            }
            else
            {
				return tr == "" ? -1 : Convert.ToInt32(tr);
            }
        }
		return -1;
    }

	/// <summary>
	/// Returns txt up to and including its last non-digit, so "A12" gives "A". A string with no
	/// non-digit, including an empty one, is returned whole; for such input GetNumRight returns -1.
	/// </summary>
	public string GetSubStrBeforeNumRight(string txt)
	{
		int ind = 0;
		for (int i = txt.Length - 1; i >= 0; i--)
		{
			if (!int.TryParse(txt[i].ToString(), out ind))
			{
				return txt.Substring(0, i+1);
			}
		}
		return txt;
	}

	private List<ObjectId> dels = new List<ObjectId>();
	/// <summary>
	/// Holds the 10-unit grid cells filled by acad_comm_text_dbl_delete. It is not cleared there,
	/// so cells persist across runs on the same instance.
	/// </summary>
	private HashSet<Point2d> sqrs = new HashSet<Point2d>();
}
