/*
 * Shows a draggable WPF window of toolbars whose buttons launch AutoCAD commands. INIT builds one
 * list of DataCmd per toolbar, paired by position with tbSurfaces, tbNetWork, tbElemnts and
 * tbDtaBase, and initCmd turns each entry into a fixed-size button that carries its DataCmd in
 * Tag. On click, CmdClick reads that Tag back and queues the command name on the active drawing.
 * If no drawing is active, nothing happens. The constructor runs InitializeComponent before it
 * touches named elements or calls INIT.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;
using System.Windows;
using System.Windows.Controls;
using Visibility = System.Windows.Visibility;
using System.Windows.Input;
using psm_atm;
using AcAp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace milania
{
	public partial class ToolBars : Window
	{
		/// <summary>
		/// content becomes the button face, acadCmdName is the command text sent on click, and s
		/// sets the button's width and height.
		/// </summary>
		public struct DataCmd
		{
			public string ToolTip;
			public object content;
			public string acadCmdName;
			public Size s;
			public DataCmd(string tooltip, object cont, string acadCmd, Size sz)
			{
				ToolTip = tooltip;
				content = cont;
				acadCmdName = acadCmd;
				s = sz;
			}
		}
		
		public void initCmd(ToolBar bar, List<DataCmd> data)
		{
			foreach (DataCmd curent in data)
			{
				bar.Items.Add(CreateCommandBtn(curent));
			}
		}

		public Button CreateCommandBtn(DataCmd data)
		{
			Button Btn = new Button();
			Btn.Height = data.s.Height; 
			Btn.Width = data.s.Width;
			// Passing true registers the handler for handled events too, so CmdClick still runs if
			// another handler marks Click as handled.
			Btn.AddHandler(Button.ClickEvent, new RoutedEventHandler(CmdClick), true);
			Btn.Content = data.content;
			Btn.ToolTip = data.ToolTip;
			// Tag holds a boxed copy of the struct, and CmdClick unboxes it, so Tag must stay a
			// DataCmd.
			Btn.Tag = data;
			
			return Btn;
		}

		public void CmdClick(object sender, RoutedEventArgs e)
		{
			Document ACD = AcAp.DocumentManager.MdiActiveDocument;
			if (ACD == null)
				return;
			DataCmd t = (DataCmd)(sender as Button).Tag;
			// The trailing space submits the command on the command line. The flags activate the
			// document, don't wrap up an inactive one, and suppress echo.
			ACD.SendStringToExecute(t.acadCmdName + " ", true, false, false);
			
		}

		public void INIT()
		{

			Size CmdBtnSize = new Size(24, 24);
			// Each toolbar here is paired by index with the list at the same position in Lists, so
			// both arrays must keep the same order and length.
			ToolBar[]tb = new ToolBar[]{tbSurfaces, tbNetWork, tbElemnts, tbDtaBase}; 

			List<DataCmd> surf = new List<DataCmd>();

			List<DataCmd> net = new List<DataCmd>();
			
			List<DataCmd> elms = new List<DataCmd>();
				
			List<DataCmd> base_dta = new List<DataCmd>();

			surf.Add(new DataCmd("Установить значение высоты H1", "H1", "PSM_CONSOLE_PIKET_EDIT_01", CmdBtnSize));
			surf.Add(new DataCmd("Установить значение высоты H2", "H2", "PSM_CONSOLE_PIKET_EDIT_02", CmdBtnSize));
			surf.Add(new DataCmd("Создать отметку", "+otm", "PSM_CONSOLE_PIKET_NEW", CmdBtnSize));
			surf.Add(new DataCmd("Дополнительные отметки сущ. земли", "+blk", "PSM_CONSOLE_PIKETS_BLK", CmdBtnSize));
			surf.Add(new DataCmd("Дополнительные отметки пр. земли", "+red", "PSM_CONSOLE_PIKETS_RED", CmdBtnSize));
			surf.Add(new DataCmd("Прогноз поверхности по всем трассам", "trgs", "PSM_CONSOLE_TREANG_BLK_ADD_BY_TRASSES", CmdBtnSize));
			surf.Add(new DataCmd("Построить треугольник по трем отметкам", "trg", "PSM_CONSOLE_TRG_NEW", CmdBtnSize));
			surf.Add(new DataCmd("Построить треугольник веером", "trgV", "PSM_CONSOLE_PIKETS_AND_TRG_BLK", CmdBtnSize));

			net.Add(new DataCmd("Добавить трассу", "Trs+", "PSM_CONSOLE_TRS_NEW", CmdBtnSize));
			net.Add(new DataCmd("Модель сети КАБЕЛЬ", "T", "PSM_CONSOLE_COMMS_NEW_KABEL", CmdBtnSize));
			net.Add(new DataCmd("Модель сети КАБЕЛЬНАЯ КАНАЛИЗАЦИЯ", "П", "PSM_CONSOLE_COMMS_NEW_TELEPH", CmdBtnSize));
			net.Add(new DataCmd("Модель сети ТРУБЫ", "Ф", "PSM_CONSOLE_COMMS_NEW_PIPE", CmdBtnSize));
			net.Add(new DataCmd("Модель сети КАНАЛ", "[0,0]", "PSM_CONSOLE_COMMS_NEW_KANAL", CmdBtnSize));
			net.Add(new DataCmd("Модель сети ПРЯМОУГОЛЬНОГО СЕЧЕНИЯ по выноскам с отметками", "[]", "PSM_CONSOLE_COMMS_NEW_TELEPH_PIKET", CmdBtnSize));
			net.Add(new DataCmd("Модель сети ЛЮБОЙ ТИП", "[!]", "PSM_CONSOLE_COMMS_NEW_ANY", CmdBtnSize));
			// elms and base_dta are empty, so tbElemnts and tbDtaBase get no buttons.
			List<DataCmd>[] Lists = new List<DataCmd>[] {surf, net, elms, base_dta };
			for (int a = 0; a < tb.Length; a++)
			{
				this.initCmd(tb[a], Lists[a]);
			}
		}

		

		public ToolBars()
		{
			InitializeComponent();
			Border1.MouseLeftButtonDown += Window_MouseLeftButtonDown;
			
			// FindName returns null when the template has no part with that name, hence the check
			// before collapsing the overflow area.
			FrameworkElement overFlowGrid = tbMain.Template.FindName("OverflowGrid", tbMain) as FrameworkElement;
			if (overFlowGrid != null)
			{
				overFlowGrid.Visibility = Visibility.Collapsed;

			}
			INIT();
		}

		private void Window_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			
			// Lets the borderless window be moved by dragging Border1 with the left button.
			DragMove();
		}

	}



}
