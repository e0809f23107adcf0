// Stand-in for the host API (not the real host): the ribbon, a plain container of tabs, panels and buttons.
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;

namespace Autodesk.Windows
{
    public static class ComponentManager
    {
        /// <summary>The host's ribbon with its home tab.</summary>
        public static RibbonControl Ribbon { get; } = new RibbonControl { Tabs = { new RibbonTab { Id = "ACAD.ID_TabHome" } } };
    }

    public class RibbonControl
    {
        public List<RibbonTab> Tabs { get; } = new List<RibbonTab>();
        public RibbonTab FindTab(string id) => Tabs.FirstOrDefault(t => t.Id == id);
    }

    public class RibbonTab
    {
        public string Id { get; set; }
        public List<RibbonPanel> Panels { get; } = new List<RibbonPanel>();
    }

    public class RibbonPanel
    {
        public string UID { get; set; }
        public RibbonPanelSource Source { get; set; }
    }

    public class RibbonItem
    {
        public string Name { get; set; }
        public string Text { get; set; }
    }

    public class RibbonPanelSource : RibbonItem
    {
        public string Title { get; set; }
        public List<RibbonItem> Items { get; } = new List<RibbonItem>();
    }

    public class RibbonRowPanel : RibbonItem
    {
        public List<RibbonItem> Items { get; } = new List<RibbonItem>();
    }

    public enum RibbonItemSize { Standard = 0, Large = 1 }

    public class RibbonToolTip
    {
        public object Content { get; set; }
        public bool IsHelpEnabled { get; set; }
        public string Command { get; set; }
    }

    /// <summary>Image and orientation are kept as given (the host's window types are not loaded here).</summary>
    public class RibbonButton : RibbonItem
    {
        public object CommandParameter { get; set; }
        public object ToolTip { get; set; }
        public bool ShowText { get; set; }
        public bool ShowImage { get; set; }
        public object LargeImage { get; set; }
        public ICommand CommandHandler { get; set; }
        public object Orientation { get; set; }
        public RibbonItemSize Size { get; set; }
    }
}
