/*
 * AutoCAD commands that build 3D block references for drainage covers and tray gratings, plus
 * helpers to sweep a solid, mark a polyline's centroid and copy polyline vertices to the
 * clipboard. Most commands collect new entities in a list and hand it to acad_Func.add_Ents once
 * at the end. psm_Lotok_resh.create carves a grating out of a box by boolean subtraction and wraps
 * it in a block. craete_vds_lotok_sborka_450 combines a tray body with three displaced copies of
 * that grating into one block, which create_lot_trassa clones along rain-sewer routes.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using milevo;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.GraphicsSystem;
using Autodesk.AutoCAD.Colors;
using obmevel.psm_knl.psm_Kernel;
using System.Windows.Forms;
using AcRx = Autodesk.AutoCAD.Runtime;


/// <summary>
/// 3d функции для псм
/// </summary>

[assembly: Autodesk.AutoCAD.Runtime.CommandClass(typeof(milania.psm_commands))]
namespace milania
{
	public class psm_commands
	{


		[CommandMethod("PSM_3D_COVER")]
		public void create_cover()
		{
			// The outer loop runs once per material, and each material gets one row per kind_arr
			// entry. This gives 4 grating parts plus 3*4*5 = 60 cover parts, 64 entities in all.
			int[] materials = { 1, 2, 3 };
			string[] diss = { "В", "Д", "ГТС", "К", "ТС" };

			// dn_arr and kind_arr are parallel arrays read with the same index, so they must keep
			// the same length.
			int[] dn_arr = { 0, 0, 0, 1 };
			int[] kind_arr = { 0, 2, 4, 1 };


			int y = 0;
			int step = 800;

			Stopwatch insert_timer = new Stopwatch();
			insert_timer.Start();
			//записываем решётки
			List<Entity> curr = new List<Entity>();
			int x = 0;
			for (int i = 0; i < kind_arr.Length; i++)
			{

				// The assembly from sborka is cloned so each placement is a separate entity; the
				// cast assumes sborka returns a BlockReference.
				Entity curr_Kryshka = cyteria_cover.sborka("РЕШ", kind_arr[i], 0, dn_arr[i]).Clone() as Entity;
				(curr_Kryshka as BlockReference).Position = new Point3d(x, y, 0);
				curr.Add(curr_Kryshka);
				x = x + step;

			}
			// Rows are spaced 800 units apart, downward from the grating row at y = 0.
			y = y - step;

			foreach (int m in materials)
			{
				for (int kind_n = 0; kind_n < kind_arr.Length; kind_n++)
				{
					// x_n restarts at 0 for every kind, so each row lines up on the left.
					int x_n = 0;
					foreach (string dis in diss)
					{

						Entity curr_Kryshka = cyteria_cover.sborka(dis, kind_arr[kind_n], m, dn_arr[kind_n]).Clone() as Entity;
						(curr_Kryshka as BlockReference).Position = new Point3d(x_n, y, 0);
						curr.Add(curr_Kryshka);
						x_n = x_n + step;
					}
					y = y - step;
				}


			}
			acad_Func.add_Ents(curr, false);
		}

		[CommandMethod("PSM_SWEEP")]
		public void COMM_SWEEP()
		{
			bool res = false;
			Entity profile = null;
			Entity axe = null;
			// Cancelling either pick ends the command with nothing drawn; clones of the picked
			// entities are passed to Sweep.
			acad_Func.get_ent("Укажите профиль вытягивания", out res, out profile);
			if (res == false)
			{
				return;
			}

			acad_Func.get_ent("Укажите ось вытягивания", out res, out axe);
			if (res == false)
			{
				return;
			}
			var solide = acad_lib.Sweep(axe.Clone() as Entity, profile.Clone() as Entity);
			acad_Func.add_Ent(solide);
		}

		[CommandMethod("PSM_POLY_CENTR_MASS")]
		public void COMM_Centr_mass_PL()
		{
			bool res;
			Entity profile = null;
			acad_Func.get_ent("Укажите профиль", out res, out profile);
			if (res == false)
			{
				return;
			}
			// Any pick that is not a Polyline ends the command without output.
			if (profile is Polyline)
			{
				var the_Profile = profile as Polyline;
				var area = the_Profile.Area / 100; //так как в метрах
				var C = acad_lib.Centr_mass(profile as Polyline);
				// The radius sqrt(area/π) gives a circle with the scaled area. For example, Area
				// 314.159 becomes 3.14159, which gives radius 1.
				var circle = new Circle(C, Vector3d.ZAxis, Math.Sqrt(area / Math.PI));
				circle.ColorIndex = 1;
				acad_Func.add_Ent(circle);
			}
		}

		[CommandMethod("PSM_PL_GET_COORD")]
		public void get_list_coords()
		{
			string output = "";
			bool res;
			int n = 1;
			// Picking repeats until the user cancels or picks something that is not a Polyline.
			while (true)
			{
				Entity poly = null;
				acad_Func.get_ent("get poly", out res, out poly);
				if (res == false)
				{
					return;
				}
				if (!(poly is Polyline))
				{
					return;
				}
				var curr_poly_coord = "";
				Polyline pl = poly as Polyline;
				int c = pl.NumberOfVertices;
				for (int i = 0; i < c; i++)
				{
					// Each vertex adds "x,y,bulge," with decimal commas turned into dots. A vertex
					// at (1,5; 2) with zero bulge yields "1.5,2,0,".
					curr_poly_coord = $"{curr_poly_coord}{pl.GetPoint2dAt(i).X.ToString().Replace(",", ".")},{pl.GetPoint2dAt(i).Y.ToString().Replace(",", ".")},{pl.GetBulgeAt(i).ToString().Replace(",", ".")},\r\n";
				}
				output = $"{output}double[] arr{n} = {{{curr_poly_coord}}};\r\n";

				// The clipboard is overwritten each pass with the accumulated text, so it holds
				// the arrays of every polyline picked so far.
				Clipboard.SetText(output);

				n++;
			}
		}

		[CommandMethod("PSM_3D_TRS_LOT")]
		public static void create_lot_trassa()
		{
			if (obmevel.psm_knl.psm_Global.psm_Vars.PrTrasses == null)
			{
				MessageBox.Show("Нет подходящих сетей");
				return;
			}
			List<Trassa> tr_c = new List<Trassa>();
			tr_c.AddRange(obmevel.psm_knl.psm_Global.psm_Vars.PrTrasses.ToList());
			// Only routes whose TypeComm equals this exact string are kept.
			tr_c = tr_c.FindAll(x => x.TypeComm == "Дождевая канализация");
			if (tr_c.Count == 0)
			{
				MessageBox.Show("Нет подходящих сетей");
				return;
			}
			List<Entity> resh_list = new List<Entity>();
			// The assembly is built once and cloned for each placement.
			BlockReference res_tempate = psm_Lotok_resh.craete_vds_lotok_sborka_450();
			foreach (Trassa t in tr_c)
			{
				Entity axe = null;
				Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
				acad_Func.get_obj_ByHandle(t.AXE.ID, doc, ref axe);
				if (axe != null)
				{
					// Placements run at 0.75, 2.25, 3.75 … along the axis, 1.5 apart and starting
					// at half the spacing, while below the axis length.
					double step = 1.5 / 2d;
					while (step < (axe as Polyline).Length)
					{
						piket curr = null;
						double angle_curr = 0;
						foreach (Communic k in t.Trubs)
						{
							// Only a pipe whose material contains the tray word, and whose span
							// has step strictly between AXE.x and its base x, can give the height.
							// The first such pipe with a non-null height wins.
							if (k.Mater.ToUpper().Trim().IndexOf("ЛОТОК") != -1 && step > k.AXE.x && step < k.AXE.GetBase().x)
							{
								piket seg = k.AXE.PlanSegment;
								if (seg != null)
								{
									angle_curr = Math.Atan2((seg.GetBase() as psm_point2d).y - seg.y, (seg.GetBase() as psm_point2d).x - seg.x);
								}
								curr = k.AXE.pGetCurrentH(step, false);
								if (curr != null)
								{
									break;
								}
							}

						}
						if (curr != null)
						{
							// X and Y come from the drawn axis at distance step; Z comes from the
							// pipe's height record.
							var ob_pos = (axe as Curve).GetPointAtDist(step);
							double x_c = ob_pos.X;
							double y_c = ob_pos.Y;
							double z_c = curr.H1.H;

							Entity ent_to_ins = res_tempate.Clone() as Entity;
							//поворачиваем блок
							(ent_to_ins as BlockReference).Rotation = angle_curr + Math.PI / 2d;

							var poss = new Point3d(x_c, y_c, z_c);
							(ent_to_ins as BlockReference).Position = poss;



							resh_list.Add(ent_to_ins);
						}

						step = step + 1.5;
					}
				}
			}
			if (resh_list.Count > 0)
			{
				acad_Func.add_Ents(resh_list, false);
			}
		}
		[CommandMethod("PSM_3D_LOT")]
		public static void create_lot()
		{
			acad_Func.add_Ent(psm_Lotok_resh.craete_vds_lotok_sborka_450());
		}


		[CommandMethod("PSM_3D_LOT_RESH")]
		public static void create_lot_resh()
		{
			// Builds a single grating block at scale 1, so in drawing units of millimetres.
			psm_Lotok_resh.create(1);
		}
	}

	/// <summary>
	/// Geometry is laid out in millimetres and scaled by the size or scale factor passed in.
	/// </summary>
	static class psm_Lotok_resh
	{
		public static BlockReference craete_vds_lotok_sborka_450()
		{
			/*  |       |      1       |       |
			    |---1---|--2---|---1---|
			     \                     /
			      \      |      |      /
			       \     |      |     /
			        |   3|      |3   |
				   1|    |      |    |1
				3   |    |      |    |    3
				     \   |      |   /
			          |  |      |  |
				      |  |      |  |

			 */

			var size = 0.001;
			// With size 0.001, global_H is 0.4275 and lotok_h is 0.5.
			var global_H = 427.5 * size;
			var lotok_h = 500 * size;

			var curr_big = psm_Lotok.create(size);
			var curr_resh = psm_Lotok_resh.create(size);


			// Grating copies sit at y = +0.5, 0 and -0.5, exactly one grating width (500 mm)
			// apart, so they abut along the tray.
			Vector3d[] pm = new Vector3d[]{
				new Vector3d(0,lotok_h,global_H),
				new Vector3d(0,0,global_H),
				new Vector3d(0,-lotok_h,global_H)
				};
			var all_st = new List<Entity>();
			all_st.Add(curr_big);
			foreach (Vector3d v in pm)
			{
				var curr = curr_resh.Clone() as Entity;
				curr.TransformBy(Matrix3d.Displacement(v));
				all_st.Add(curr);
			}


			string block_name = "PSM_3D_VDS_LOTOK_450";
			// The parts are already scaled, so the block is made at scale 1.
			return acad_Func.CREATE_BLOCK_ELEMENTS(ref all_st, block_name, new Point3d(0, 0, 0), 1d);

		}
		public static BlockReference create(double scale)
		{
			//габариты лотка
			int lenth = 537;
			int wide = 500;
			int heihgt = 45;
			//точек на каркас
			int num_star = 15;
			//шаг между точками вдоль оси
			double step = (double)wide / (num_star - 1);
			//расстояние между осями в пределе строки
			double between = step / 2;

			// With num_star 15, step = 500/14 ≈ 35.71, between ≈ 17.86, small_H ≈ 8.93, and w =
			// 190 − between ≈ 172.14.
			double small_H = between / 2;

			//расстояние между центрами
			double step_ceters = 190;

			//ширина опорного каркаса
			var w = step_ceters - between;

			//создаём тяжи впемёта вдоль
			Solid3d[] solids = new Solid3d[] { new Solid3d(), new Solid3d(), null };

			//создаём бок части
			solids[0].CreateBox(lenth, wide, heihgt);

			//создаём тяжи впемёта вдоль
			solids[1].CreateBox(w, between, heihgt);

			Solid3d substract = new Solid3d();

			// Equal radii make a round post of radius small_H. Posts united at x = ±w/2 give the
			// bar rounded ends, forming a slot.
			substract.CreateFrustum(heihgt, small_H, small_H, small_H);
			double dix = w / 2;

			Solid3d secondV = substract.Clone() as Solid3d;

			(substract as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(-dix, 0, 0)));
			(secondV as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(dix, 0, 0)));

			solids[1].BooleanOperation(BooleanOperationType.BoolUnite, substract);
			solids[1].BooleanOperation(BooleanOperationType.BoolUnite, secondV);
			//групируем впемёта в один солид и перемещаем его в сроку

			var big_d = (w + step) / 2;//расстояние от оси начала лотка до второго впемёта
			var small_d = wide / 2;//расстояние от оси начала лотка до первого впемёта
			(solids[1] as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(-big_d, -small_d, 0)));
			var curr_v = solids[1].Clone() as Solid3d;
			(curr_v as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(big_d * 2, 0, 0)));
			solids[1].BooleanOperation(BooleanOperationType.BoolUnite, curr_v);

			Solid3d substract_1 = new Solid3d();
			// A thin bar twice the grating length is turned 45° and raised to the top face.
			// solids[2] is its copy, and the loop moves the two in opposite Y directions so
			// diagonal grooves cover the face.
			substract_1.CreateBox(lenth * 2, between - between / 10, 5);

			(substract_1 as Entity).TransformBy(Matrix3d.Rotation(Math.PI / 4d, Vector3d.ZAxis, new Point3d(0, 0, 0)));
			(substract_1 as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(0, 0, heihgt / 2d)));


			solids[2] = (substract_1 as Entity).Clone() as Solid3d;
			substract = new Solid3d();
			// A square pad, raised so it spans z 17.5 to 27.5, cuts a 5 mm recess into the 22.5
			// top, with a through post at its centre.
			substract.CreateBox(between * 2, between * 2, 10);
			Solid3d substract_star = new Solid3d();
			substract_star.CreateFrustum(heihgt, small_H, small_H, small_H);
			(substract as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(0, 0, heihgt / 2d)));
			substract.BooleanOperation(BooleanOperationType.BoolUnite, substract_star);
			Solid3d second_nest = (substract as Entity).Clone() as Solid3d;

			var g_l = step_ceters + small_H;
			g_l = g_l + (lenth / 2d - g_l) / 2;
			var g_w = wide / 2 - 2 * step;
			(substract as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(-g_l, g_w, 0)));
			(second_nest as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(g_l, g_w, 0))); ;

			substract.BooleanOperation(BooleanOperationType.BoolUnite, second_nest);


			var red = (substract as Entity).Clone() as Solid3d;
			(red as Entity).TransformBy(Matrix3d.Rotation(Math.PI, Vector3d.ZAxis, new Point3d(0, 0, 0)));
			substract.BooleanOperation(BooleanOperationType.BoolUnite, red);

			solids[0].BooleanOperation(BooleanOperationType.BoolSubtract, (substract as Entity).Clone() as Solid3d);

			//сдвигаем впемёты

			//решаем разное количество рядов впемётов
			for (int i = 0; i < num_star; i++)
			{
				// Each of the 15 passes cuts one slot row and two grooves, then shifts them by
				// step. The slot rows go from y = −250 to +250.
				solids[0].BooleanOperation(BooleanOperationType.BoolSubtract, (solids[1] as Entity).Clone() as Solid3d);
				solids[0].BooleanOperation(BooleanOperationType.BoolSubtract, (substract_1 as Entity).Clone() as Solid3d);
				solids[0].BooleanOperation(BooleanOperationType.BoolSubtract, (solids[2] as Entity).Clone() as Solid3d);


				(solids[1] as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(0, step, 0)));
				(substract_1 as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(0, step, 0)));
				(solids[2] as Entity).TransformBy(Matrix3d.Displacement(new Vector3d(0, -step, 0)));


			}
			(solids[0] as Entity).ColorIndex = 253;

			List<Entity> k = new List<Entity>();
			// A clone goes into the block, so solids[0] can be disposed after the block is made.
			k.Add((solids[0] as Entity).Clone() as Entity);


			string block_name = "_PSM_3D_VDS_LOTOK_450_COVER";
			var curr_block = acad_Func.CREATE_BLOCK_ELEMENTS(ref k, block_name, new Point3d(0, 0, 0), scale);



			if (!solids[0].IsDisposed)
				solids[0].Dispose();
			return curr_block;
		}
	}
}
