// Stand-in for the host API (not the real host): layouts and the plot set, plain containers; nothing is plotted.
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Plot settings keep only device, media, rotation and the lineweight flag. Most validator
    /// setters, the info validator and the engine's steps accept their calls and keep nothing.
    /// </summary>
    public enum PlotRotation { Degrees000 = 0, Degrees090 = 1, Degrees180 = 2, Degrees270 = 3 }
    public enum PlotPaperUnit { Millimeters = 1 }
    public enum PlotType { Window = 4 }
    public enum StdScaleType { ScaleToFit = 0 }

    public struct CustomScale
    {
        readonly double numerator, denominator;
        public CustomScale(double numerator, double denominator) { this.numerator = numerator; this.denominator = denominator; }
    }

    /// <summary>Plot settings; the paper size follows the "(W x H MM)" part of the media name.</summary>
    public class PlotSettings : DBObject
    {
        internal string device = "", media = "";
        internal PlotRotation rotation;
        internal bool modelType, printLineweights;
        public PlotSettings(bool modelType) { this.modelType = modelType; }
        public PlotRotation PlotRotation => rotation;
        public bool PrintLineweights { get => printLineweights; set { W(); printLineweights = value; } }
        public bool ModelType => modelType;
        public Point2d PlotPaperSize
        {
            get
            {
                var m = Regex.Match(media, @"\((\d+(?:\.\d*)?)[^\d]+(\d+(?:\.\d*)?)");
                return m.Success ? new Point2d(double.Parse(m.Groups[1].Value, CultureInfo.InvariantCulture), double.Parse(m.Groups[2].Value, CultureInfo.InvariantCulture)) : new Point2d(210, 297);
            }
        }
        /// <summary>
        /// Margins are fixed at zero here, whereas the host reports the unprintable margins of the
        /// chosen device and media.
        /// </summary>
        public Extents2d PlotPaperMargins => new Extents2d(0, 0, 0, 0);
        public void CopyFrom(DBObject source)
        {
            W();
            if (source is PlotSettings s) { device = s.device; media = s.media; rotation = s.rotation; printLineweights = s.printLineweights; }
        }
        internal override string DxfName => "PLOTSETTINGS";
    }

    public class Layout : PlotSettings
    {
        string layoutName = "Model";
        Layout() : base(true) { }
        public string LayoutName { get => layoutName; set { W(); layoutName = value; } }
        internal override string DxfName => "LAYOUT";
    }

    public class PlotSettingsValidator
    {
        public static PlotSettingsValidator Current { get; } = new PlotSettingsValidator();
        static readonly string[] Media = { "ISO_A4_(210.00_x_297.00_MM)", "ISO_A3_(297.00_x_420.00_MM)", "ISO_A2_(420.00_x_594.00_MM)", "ISO_A1_(594.00_x_841.00_MM)", "ISO_A0_(841.00_x_1189.00_MM)" };
        public void SetPlotConfigurationName(PlotSettings plotSet, string plotDeviceName, string mediaName) { plotSet.device = plotDeviceName; if (mediaName != null) plotSet.media = mediaName; }
        public void RefreshLists(PlotSettings plotSet) { }
        /// <summary>
        /// This and the other empty setters below (all but SetPlotRotation) change nothing in this
        /// stub, while the host's validator stores each value in the settings.
        /// </summary>
        public void SetPlotPaperUnits(PlotSettings plotSet, PlotPaperUnit units) { }
        public void SetPlotOrigin(PlotSettings plotSet, Point2d origin) { }
        public void SetUseStandardScale(PlotSettings plotSet, bool useStandard) { }
        public void SetCustomPrintScale(PlotSettings plotSet, CustomScale scale) { }
        public void SetPlotRotation(PlotSettings plotSet, PlotRotation rotationType) => plotSet.rotation = rotationType;
        public void SetPlotWindowArea(PlotSettings plotSet, Extents2d window) { }
        public void SetPlotType(PlotSettings plotSet, PlotType plotType) { }
        public void SetStdScaleType(PlotSettings plotSet, StdScaleType scaleType) { }
        /// <summary>
        /// The same five ISO sheets come back for any settings, while the host lists the media of
        /// the configured device.
        /// </summary>
        public StringCollection GetCanonicalMediaNameList(PlotSettings plotSet) { var c = new StringCollection(); c.AddRange(Media); return c; }
        public string GetLocaleMediaName(PlotSettings plotSet, string canonicalName) => canonicalName.Replace('_', ' ');
        public void SetCanonicalMediaName(PlotSettings plotSet, string mediaName) => plotSet.media = mediaName;
    }
}

namespace Autodesk.AutoCAD.PlottingServices
{
    public enum ProcessPlotState { NotPlotting = 0 }
    public enum MatchingPolicy { MatchEnabled = 2 }
    public enum PlotMessageIndex { DialogTitle = 0, CancelJobButtonMessage = 1, SheetProgressCaption = 4, MessageCount = 5 }

    public class PlotInfo : IDisposable
    {
        public ObjectId Layout { get; set; }
        public PlotSettings OverrideSettings { get; set; }
        public void Dispose() { }
    }

    public class PlotInfoValidator : IDisposable
    {
        public MatchingPolicy MediaMatchingPolicy { get; set; }
        public void Validate(PlotInfo info) { }
        public void Dispose() { }
    }

    public class PlotPageInfo : IDisposable { public void Dispose() { } }

    public class PlotProgressDialog : IDisposable
    {
        public PlotProgressDialog(bool isPreview, int sheets, bool showCancelSheetButton) { }
        public void set_PlotMsgString(PlotMessageIndex index, string value) { }
        public int LowerPlotProgressRange { get; set; }
        public int UpperPlotProgressRange { get; set; }
        public int PlotProgressPos { get; set; }
        public int LowerSheetProgressRange { get; set; }
        public int UpperSheetProgressRange { get; set; }
        public int SheetProgressPos { get; set; }
        public bool IsVisible { get; set; }
        public void OnBeginPlot() { }
        public void OnBeginSheet() { }
        public void OnEndSheet() { }
        public void OnEndPlot() { }
        public void Dispose() { }
    }

    /// <summary>A plot engine with no device: every step is accepted and nothing is produced.</summary>
    public class PlotEngine : IDisposable
    {
        public void BeginPlot(PlotProgressDialog plotProgress, object parameters) { }
        public void BeginDocument(PlotInfo plotInfo, string documentName, object parameters, int copies, bool plotToFile, string fileName) { }
        public void BeginPage(PlotPageInfo pageInfo, PlotInfo plotInfo, bool lastPage, object parameters) { }
        public void BeginGenerateGraphics(object parameters) { }
        public void EndGenerateGraphics(object parameters) { }
        public void EndPage(object parameters) { }
        public void EndDocument(object parameters) { }
        public void EndPlot(object parameters) { }
        public void Dispose() { }
    }

    public static class PlotFactory
    {
        /// <summary>
        /// This stub always reports NotPlotting, whereas the host gives its current plot state.
        /// </summary>
        public static ProcessPlotState ProcessPlotState => ProcessPlotState.NotPlotting;
        public static PlotEngine CreatePublishEngine() => new PlotEngine();
    }
}
