/*
 * Keeps the standard names of pipeline elements in one shared array, and each name's position in
 * it is that element's code. A ppu_any gets its code by matching its name exactly against the
 * array. isConnent picks a ten-entry table by the element's own code, reads the entry at the other
 * element's code and compares it with a requested level. SelectConnect runs that check against one
 * instance per standard name and returns the names that pass, in array order.
 */
using psm_atm;
using System.Collections.Generic;
using Form = System.Windows.Forms;
using winF = System.Windows.Forms;


namespace milania
{
	public static class PPU_VARS
	{
		/// <summary>
		/// Position in this array is the element code, and each table in isConnent has one entry
		/// per position, so reordering or adding names shifts codes out of step with those tables.
		/// </summary>
		public static string[] STD_PPU_NAME = new string[] { "Труба", "Заглушка", "ТРОйник", "Отвод", "ПEреход", "ОБЧответвление", "ПАРответвление", "Кран", "Zэлемент", "ПЭлемент" };
	}
	public class ppu_any
	{
		private string Name;
		public int code;
		private int priorConnect;
		private ppu_pipe t1;
		private bool Zn_trb;
		private bool Zn_izo;
		private bool kab;
		private bool mzi;

		public ppu_any()
		{

		}
		public ppu_any(string name)
		{
			// A name not in the list gives code -1, for which isConnent finds no table and always
			// returns false.
			this.code = GetCodeByName(name);
			this.Name = name;
		}

		/// <summary>
		/// Case-sensitive linear search; the first exact match wins and -1 means not found.
		/// </summary>
		private int GetCodeByName(string Name)
		{
			for (int a = 0; a < PPU_VARS.STD_PPU_NAME.Length; a++)
			{
				if (Name == PPU_VARS.STD_PPU_NAME[a])
				{
					return a;
				}
			}
			return -1;
		}

		public  List<string> SelectConnect(int Level)
		{
			List<ppu_any> pp_set = new List<ppu_any>();
			foreach (string itm in PPU_VARS.STD_PPU_NAME)
			{
				pp_set.Add(new ppu_any(itm));
			}

			List<string> res = new List<string>();
			foreach (ppu_any item in pp_set)
			{
				if (isConnent(item.code, Level))
				{
					res.Add(item.Name);
				}
			}
			return res;
		}
			
		/// <summary>
		/// Codes 5 and 6 share a table, and every code above 7 uses the last one. The result is
		/// true only when cntCode is 0 to 9 and that entry equals LevelConnect. For example, code 0
		/// with cntCode 2 and level 2 reads entry 2 of {1,1,2,...}, which is 2, so the result is
		/// true.
		/// </summary>
		public bool isConnent(int cntCode, int LevelConnect)
		{
			int[] RET = null;

			if (this.code == 0)
			{
				int[] DM = { 1, 1, 2, 1, 1, 1, 2, 1, 2, 2 };
				RET = DM;
			}
			if (this.code == 1)
			{
				int[] DM = { 1, 0, 2, 2, 2, 1, 1, 1, 2, 2 };
				RET = DM;
			}

			if (this.code == 2)
			{
				int[] DM = { 1, 1, 1, 2, 1, 1, 1, 1, 2, 2 };
				RET = DM;
			}

			if (this.code == 3)
			{
				int[] DM = { 1, 1, 2, 1, 1, 1, 1, 1, 2, 2 };
				RET = DM;
			}

			if (this.code == 4)
			{
				int[] DM = { 1, 2, 1, 1, 0, 2, 2, 2, 2, 2 };
				RET = DM;
			}

			if (this.code == 5 || this.code == 6)
			{
				int[] DM = { 1, 1, 1, 1, 2, 0, 0, 1, 2, 2 };
				RET = DM;
			}

			if (this.code == 7)
			{
				int[] DM = { 1, 1, 1, 1, 2, 1, 1, 2, 2, 2 };
				RET = DM;
			}

			if (this.code >7)
			{
				int[] DM = { 1, 2, 2, 2, 1, 2, 2, 1, 2, 2 };
				RET = DM;
			}



			if (RET == null)
			{
				return false;
			}
			// Acts as a bounds-checked lookup of RET[cntCode].
			for (int a = 0; a < RET.Length; a++)
			{
				if (cntCode == a)
				{
					if (LevelConnect == RET[a])
					{
						return true;
					}

				}

			}
			return false;
		}
	}


	class ppu_otvod: ppu_any
	{
		public int angel;
		public int udlin;
		public ppu_otvod()
		{

		}

	}

	class ppu_contr : ppu_any
	{
		ppu_pipe t2;
		public ppu_contr()
		{

		}
	}
	class ppu_pipe
	{
		public int dtr;
		public int wtr;
		public int diz;
		public int len;
		public ppu_pipe()
		{

		}
	}
}
