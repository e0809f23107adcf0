using System;
using System.Windows;
using System.Windows.Media.Imaging;
using System.Windows.Input;
using System.Windows.Controls;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.Windows;
using Autodesk.AutoCAD.Runtime;

using obmevel.psm_knl;

namespace psm_ribbon
{
    static class psm_ribb
    {

        //добавить панель на вкладку управления AutoCAD для командного интерфейса системы
        public static void ADD_PANEL()
        {
            // If the Home tab is missing, the first ribbon tab is used instead. The result is null
            // only when the ribbon is not yet created.
            var NewTab = get_tab_ID("ACAD.ID_TabHome");
            if (NewTab == null) return;
            // The UID check makes the command idempotent. Without it, each run would add another
            // copy of the panel.
            if (isExistPanel(NewTab, "ObmeVel.Profil.Panel")) return;

            var NewPanel = СreatePanel("ObmeVel.Profil.Panel");
            // The empty title leaves the panel with no caption text under the button.
            var NewPanelSource = СreatePanelSource(""); //создание источника панели
            //создание кнопки добавить пункт в меню
            var btn = CreateBtn(Orientation.Vertical, "CyleLia.Проектная система Профиль (http://obmevel.example)", "ПС Профиль", "PSM_I", "ObmeVel_Profil_Start", "psm_label_acad_ribbon.png");
            //создать ряд панелей
            var rowPanel = new RibbonRowPanel();
            rowPanel.Items.Add(btn);
            NewPanelSource.Items.Add(rowPanel);
            NewPanel.Source = NewPanelSource;
            // Inserting at index 0 places the panel before the existing Home tab panels.
            NewTab.Panels.Insert(0, NewPanel);
        }

        //проверка, создана ли уже вкладка и панель на ней
        public static bool isExistPanel(RibbonTab tab, string id)
        {
            foreach (RibbonPanel item in tab.Panels)
                if (item.UID == id) return true;
            return false;
        }

        //получить таб по его ID или вернуть первый таб главного меню если запрошенный таб не найден
        public static RibbonTab get_tab_ID(string ID)
        {
            var ribbon = ComponentManager.Ribbon;
            if (ribbon == null) return null;
            var NewTab = ribbon.FindTab(ID);
            // Indexing Tabs[0] throws if the ribbon has no tabs at all.
            if (NewTab == null) NewTab = (ribbon.Tabs)[0];
            return NewTab;
        }

        // создать новую панель
        public static RibbonPanel СreatePanel(String NewID)
        {
            return new RibbonPanel { UID = NewID };
        }

        // создать новый источник панели
        public static RibbonPanelSource СreatePanelSource(String title)
        {
            return new RibbonPanelSource() { Title = title };
        }

        // создать ряд кнопок
        public static RibbonRowPanel CreateRow()
        {
            return new RibbonRowPanel();
        }

        // Загрузка изображения
        public static BitmapImage LoadImage(string ImageName)
        {
            try
            {
               // Images are read from the RESOURCES folder under the application work path.
               var FovDir=psm_function_system.sys_GetAppPathWork(true) + "\\RESOURCES\\";
               // Backslashes become forward slashes so the path forms a file URI.
               var strpath = new Uri(FovDir.Replace('\\', '/') + ImageName);
               return new BitmapImage(strpath);
            }
            catch
            { 
               // On any load failure the button is still created, only without its large image.
               return null;
            }
        }

        // создание кнопки Ribbon
        public static RibbonButton CreateBtn(Orientation orient, string hint, string txt, string strcmd, string cmdName, string imgFile)
        {
            // подсказка к кнопке
            var rtt = new RibbonToolTip
            {
                Content = hint,
                IsHelpEnabled = false,
                Command = cmdName
            };

            // CommandParameter holds the string sent to the drawing, while Name is the value the
            // tooltip shows as its command.
            var btn = new RibbonButton
            {
                CommandParameter = strcmd, //строка команды при нажатии на кнопку
                Name = cmdName, //заголовок кнопки при нажатии на которую выполнится команды
                ToolTip = rtt, //подсказка
                Text = txt, //имя кнопки
                ShowText = true, //вместе с текстом
                ShowImage = true, //Отображать картинку
                // рисунок из папки ресурсов
                LargeImage = LoadImage(imgFile),
                CommandHandler = new RibbonCommandHandler(), //выполнить команду
                Orientation = orient, //ориентация кнопки
                Size = RibbonItemSize.Large // большой размер кнопки
            };

            return btn;
        }
        //Для отладки выводит список вкладок текущего этапа
        public static string get_list()
        {
            var ribbon = ComponentManager.Ribbon;
            if (ribbon == null) return "";
            string res = "";
            foreach (RibbonTab it in ribbon.Tabs)
                res += it.Id + '\n';
            return res;
        }

    }//static class

    //обработчик нажатий на кнопки в менюле
    class RibbonCommandHandler : ICommand
    {
        // перегружаем интерфейс ICommand для реализации поведения кнопки Ribbon
        public event EventHandler CanExecuteChanged;

        // всегда разрешено
        public bool CanExecute(object parameter) { return true; }

        // выполнить команду, посланную по parameter
        public void Execute(object parameter)
        {
            // получим текущий документ Автокад-а для отправки строки команды
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            // следим, что document существует, And параметр прислан ожидаемый
            if ((doc != null) && parameter is RibbonButton)
                // отправляем в Автокад строку команды при нажатии на кнопку Ribbon
                doc.SendStringToExecute((parameter as RibbonButton).CommandParameter + " ", true, false, true);
        }
    }//class
}//namespace
