/*
 * Plots a fixed window of the active drawing's model space to a PDF file. PLOT locks the document,
 * finds the model-space layout inside a transaction and passes it to PLOT_TO_PDF. PLOT_TO_PDF
 * copies that layout's plot settings and uses SetClosestMediaName to pick the paper whose area is
 * closest to the window. It then sets scale, rotation and window area, and hands the settings to
 * PrintLayout. PrintLayout turns background plotting off around Print, which validates the plot
 * info and runs the publish engine through one document with one page. DocumentName, filled by
 * PLOT, is the name Print gives the engine.
 */
using System;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.ApplicationServices;
using System.Collections.Specialized;
using System.Globalization;
using ZwSoft.ZwCAD.PlottingServices;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
namespace milania
{
    public class MYPLOT
    {
    /// <summary>
    /// Set from the active document by PLOT and passed by Print to BeginDocument as the document
    /// name.
    /// </summary>
    public string DocumentName;
    [DllImport("accore.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "acedTrans")]
    private static extern int acedTrans13(double[] point, IntPtr fromRb, IntPtr toRb, int disp, double[] result);

    [DllImport("acad.exe", CallingConvention = CallingConvention.Cdecl, EntryPoint = "acedTrans")]
    private static extern int acedTrans12(double[] point, IntPtr fromRb, IntPtr toRb, int disp, double[] result);
    /// <summary>
    /// Chooses the native acedTrans entry point by host major version: above 12 it calls the
    /// accore.dll import, otherwise the acad.exe one, and each import is bound only when first
    /// called.
    /// </summary>
    private static int acedTrans(double[] point, IntPtr fromRb, IntPtr toRb, int disp, double[] result)
    {
        if (ZwSoft.ZwCAD.ApplicationServices.Application.Version.Major > 12)
            return acedTrans13(point, fromRb, toRb, disp, result);
        else
            return acedTrans12(point, fromRb, toRb, disp, result);
    }

    public void PLOT()
    {
        // Divides the window size when matching paper and multiplies the custom print scale in
        // PLOT_TO_PDF.
        int plot_scale = 1;
        Document acDoc = ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
        DocumentName = acDoc.Name;
        try
        {
            // The lock and transaction stay open for the whole plot, because PLOT_TO_PDF works on
            // the layout object opened inside them.
            using (acDoc.LockDocument())
            {
                using (ZwSoft.ZwCAD.DatabaseServices.Transaction vrtTask = acDoc.TransactionManager.StartTransaction())
                {
                    // vrtTask - готовый к использованию объект транзакции
                    Database acCurDb = acDoc.Database;
                    using (var acBlkTbl = vrtTask.GetObject(acCurDb.BlockTableId, OpenMode.ForRead) as BlockTable) // Таблица блоков
                    {
                        if (acBlkTbl == null)
                            throw new Exception("block table is null");
                        using (var acBlkTblRec = vrtTask.GetObject(acBlkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead) as BlockTableRecord) // Запись таблицы блоков для моделей
                        {
                            if (acBlkTblRec == null)
                                throw new Exception("model space is null");

                            // The layout owned by the model-space record is the one plotted, so
                            // the window below is taken from model space.
                            using (var pageLayout = vrtTask.GetObject(acBlkTblRec.LayoutId, OpenMode.ForRead) as Layout)
                            {
                                if (pageLayout == null)
                                    throw new Exception("layout is null");
                                // The fixed window spans 209.9 by 297.5 units, which at scale 1 is
                                // the size the paper search tries to match.
                                PLOT_TO_PDF(
                                    new Extents2d(0.1, -0.5, 210, 297),
                                    pageLayout,
                                    String.Format("C:/test/test.pdf"),
                                    "DWG to PDF.pc3",
                                    plot_scale);
                            }
                        }// Записи таблицы блоков
                    }// Таблицы блоков
                    // Objects are only opened for read here, so the commit just ends the
                    // transaction normally.
                    vrtTask.Commit();// Подтверждает выполнение наших изменений
                }// Транзакция
            }// Блокировка документа
        }
        catch (Exception exs)
        {
            // Any failure, including a busy plotter or no paper found, ends up as a command-line
            // message instead of reaching the caller.
            acDoc.Editor.WriteMessage("Exception: " + exs.Message);
        }
    }

    /// <summary>
    /// Holds the best candidate so far; an empty Name means none is taken yet, so the first medium
    /// is always accepted.
    /// </summary>
    private class SelectedMedia
    {
        public string Name = "";
        public double Offset = 0;
        public PlotRotation Rotation;
        public void Update(string name, double offset, PlotRotation rotation_type)
        {
            Name = name;
            Offset = offset;
            Rotation = rotation_type;
        }
    };

    /// <summary>
    /// Scans the device's canonical media names and sets on ps the one whose area is closest to
    /// need_layout_size, together with its rotation, then returns its locale name.
    /// </summary>
    public string SetClosestMediaName(PlotSettings ps, Point2d need_layout_size, bool match_printable_area = true)
    {
        PlotSettingsValidator psv = PlotSettingsValidator.Current;

        psv.SetUseStandardScale(ps, false);
        psv.SetStdScaleType(ps, StdScaleType.ScaleToFit);
        // Lists are refreshed after the settings change so the media list matches the current
        // device.
        psv.RefreshLists(ps);
        StringCollection media_list = psv.GetCanonicalMediaNameList(ps);

        // рассчитываем и запоминаем наилучшее совпадение по размеру

        SelectedMedia selected_media = new SelectedMedia { Offset = 0, Name = "", Rotation = PlotRotation.Degrees000 };
        foreach (string name in media_list)
        {
            double width = 0;
            double height = 0;
            bool use_locale_media = true;
            // Size is first parsed from the display name, which avoids switching media; if parsing
            // throws, the medium is made current and its real size is read in millimetres.
            try
            {
                string str = psv.GetLocaleMediaName(ps, name);
                Point2d point = GetSizeByLocaleMediaName(str);
                width = point.X;
                height = point.Y;
            }
            catch
            {
                psv.SetCanonicalMediaName(ps, name);
                psv.SetPlotPaperUnits(ps, PlotPaperUnit.Millimeters);
                width = ps.PlotPaperSize.X;
                height = ps.PlotPaperSize.Y;
                use_locale_media = false;
            }
            // Rotation is 90 degrees when the paper, allowing 0.1 tolerance, is short in either
            // dimension; paper 297 by 210 against a need of 210 by 297 gives 210.1 < 297, so 90
            // degrees.
            PlotRotation rotation = (width + 0.1 < need_layout_size[0] || height + 0.1 < need_layout_size[1]) ? PlotRotation.Degrees090 : PlotRotation.Degrees000;
            // Only areas are compared, so the same example gives |62370 - 62370| = 0.
            double offset = Math.Abs(width * height - need_layout_size[0] * need_layout_size[1]); // чем меньше, тем лучше
            if (String.IsNullOrEmpty(selected_media.Name) || offset < selected_media.Offset)
            {
                selected_media.Update(name, offset, rotation);
            }

            // Refinement runs when the medium is unrotated, or when turned it still covers the
            // need: in the example height 210 is not below 210 and width 297 is not below 297, so
            // it passes.
            if (rotation != PlotRotation.Degrees090 || (!(height < need_layout_size[0]) && !(width < need_layout_size[1])))
            {
                // можно выбрать, проверяем, уменьшится ли расхождение
                if (use_locale_media)
                {
                    psv.SetCanonicalMediaName(ps, name);
                    psv.SetPlotPaperUnits(ps, PlotPaperUnit.Millimeters);
                    width = ps.PlotPaperSize.X;
                    height = ps.PlotPaperSize.Y;
                }
                // Subtracting both margins on each axis measures the printable area, so the offset
                // compares what can be drawn rather than the sheet.
                if (match_printable_area)
                {
                    width -= ps.PlotPaperMargins.MinPoint.X + ps.PlotPaperMargins.MaxPoint.X;
                    height -= ps.PlotPaperMargins.MinPoint.Y + ps.PlotPaperMargins.MaxPoint.Y;
                }
                offset = Math.Abs(width * height - need_layout_size[0] * need_layout_size[1]); // чем меньше, тем лучше
                if (String.IsNullOrEmpty(selected_media.Name) || offset < selected_media.Offset)
                {
                    selected_media.Update(name, offset, rotation);
                    // A near-exact match stops the search early.
                    if (Math.Abs(selected_media.Offset) < 0.01)
                        break; // если совпадение слишком хорошее, не надо повышать риск ошибок
                }
            }
        }
        // The loop leaves whichever medium was tried last as current, so the chosen one and its
        // rotation are set explicitly here.
        psv.SetCanonicalMediaName(ps, selected_media.Name);
        psv.SetPlotRotation(ps, selected_media.Rotation);
        return psv.GetLocaleMediaName(ps, selected_media.Name);
    }

    /// <summary>
    /// Reads two numbers from the parentheses ending a name such as "Sheet (210,5 x 297 MM)",
    /// giving 210.5 and 297, with a comma decimal turned into a point.
    /// </summary>
    private Point2d GetSizeByLocaleMediaName(string locale_media_name)
    {
        Regex regexp = new Regex(@"^.+?\((\d+(?:[,.]\d*)?)[^\d]+(\d+(?:[,.]\d*)?)[^\d]+\)$");
        // A bare "210 x 297 mm" has no parentheses, so it is wrapped as "temp(210 x 297 mm)" to
        // fit the pattern; if it still fails, matches[0] throws and the caller falls back to the
        // device size.
        if (!regexp.IsMatch(locale_media_name))
            locale_media_name = String.Format("temp({0})", locale_media_name);
        MatchCollection matches = regexp.Matches(locale_media_name);
        double value_x = Convert.ToDouble(matches[0].Groups[1].Value.Replace(",", "."), NumberFormatInfo.InvariantInfo);
        double value_y = Convert.ToDouble(matches[0].Groups[2].Value.Replace(",", "."), NumberFormatInfo.InvariantInfo);
        Point2d size = new Point2d(value_x, value_y);
        return size;
    }
    public void PLOT_TO_PDF(Extents2d rect, Layout layout, string pdfName, string plotter_name, double scale)
    {
        PlotSettingsValidator psv = PlotSettingsValidator.Current;
        // Works on a separate settings object filled from the layout, which is later passed as an
        // override instead of being written back.
        using (var ps = new PlotSettings(layout.ModelType))
        {
            ps.CopyFrom(layout);
            // The device is set and lists refreshed before the media search, since the available
            // media depend on the device.
            psv.SetPlotConfigurationName(ps, plotter_name, null);
            psv.RefreshLists(ps);
            // Paper is matched to the window size divided by scale, e.g. 209.9 by 297.5 at scale
            // 1.
            string closest = SetClosestMediaName(ps, new Point2d((rect.MaxPoint.X - rect.MinPoint.X) / scale, (rect.MaxPoint.Y - rect.MinPoint.Y) / scale), true);
            if (String.IsNullOrEmpty(closest))
                throw new Exception("Paper format not found");
            psv.SetPlotPaperUnits(ps, PlotPaperUnit.Millimeters);
            psv.SetPlotOrigin(ps, Point2d.Origin);  // надо обнулять, относительно окна печати - не работает
            psv.SetUseStandardScale(ps, false);
            psv.SetCustomPrintScale(ps, new CustomScale(1, 1.004 * scale));
            // The rotation chosen by the media search is turned further: 0 becomes 180 and any
            // other value becomes 270.
            psv.SetPlotRotation(ps, ps.PlotRotation == PlotRotation.Degrees000 ? PlotRotation.Degrees180 : PlotRotation.Degrees270);
            Point3d p1=new Point3d(rect.MinPoint.X, rect.MinPoint.Y, 0);
            Point3d p2 =new Point3d(rect.MaxPoint.X, rect.MaxPoint.Y, 0);
            // Each buffer holds one short value naming a coordinate system for acedTrans, so the
            // window corners are converted from system 0 to system 2.
            ResultBuffer source = new ResultBuffer(new TypedValue(5003, 0));
            ResultBuffer dest = new ResultBuffer(new TypedValue(5003, 2));
              // In ZWCAD the acedTrans function returns Int32, not a RTType.
                // Therefore, we must allocate ourselves a buffer to hold the result
            double[] result=new double[3];
            // A disp of 0 makes acedTrans treat the value as a point, not a displacement.
            acedTrans(p1.ToArray(), source.UnmanagedObject, dest.UnmanagedObject, 0, result);

            double [] result2 =new double[3];
            acedTrans(p2.ToArray(), source.UnmanagedObject, dest.UnmanagedObject, 0, result2);
            // Only the X and Y of the converted corners define the window.
            psv.SetPlotWindowArea(ps, new Extents2d(result[0], result[1], result2[0], result2[1]));
            psv.SetPlotType(ps, ZwSoft.ZwCAD.DatabaseServices.PlotType.Window);
            ps.PrintLineweights = true;
            PrintLayout(ps, layout.ObjectId, layout.LayoutName, pdfName);
        }
    }

    /// <summary>
    /// Saves BACKGROUNDPLOT and sets it to 0 so the plot runs in the foreground; the outer finally
    /// restores the saved value even when printing throws.
    /// </summary>
    public void PrintLayout(PlotSettings plot_settings, ObjectId layout_id, string layout_name, string filename = "")
    {
        object bgp = ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("BACKGROUNDPLOT");
        try
        {
            ZwSoft.ZwCAD.ApplicationServices.Application.SetSystemVariable("BACKGROUNDPLOT", 0);
            // Stops at once when another plot is already in progress instead of waiting for it.
            if (PlotFactory.ProcessPlotState != ProcessPlotState.NotPlotting)
                throw new Exception("Плоттер в данный момент занят");

            PlotInfo plot_info = new PlotInfo();
            try
            {
                plot_info.Layout = layout_id;
                // The settings built in PLOT_TO_PDF override the layout's stored ones for this
                // plot only.
                plot_info.OverrideSettings = plot_settings;
                Print(layout_name, plot_info, filename);
            }
            finally
            {
                plot_info.Dispose();
            }
        }
        finally
        {
            ZwSoft.ZwCAD.ApplicationServices.Application.SetSystemVariable("BACKGROUNDPLOT", bgp);
        }
    }

    protected void Print(string layout_name, PlotInfo plot_info, string filename)
    {
        // Plot info is validated before the engine uses it, and the validator is disposed even
        // when Validate throws.
        PlotInfoValidator plot_info_validator = new PlotInfoValidator { MediaMatchingPolicy = MatchingPolicy.MatchEnabled };
        try
        {
            plot_info_validator.Validate(plot_info);
        }
        finally
        {
            plot_info_validator.Dispose();
        }
        using (PlotEngine engine = PlotFactory.CreatePublishEngine())
        {
            using (var progress = new PlotProgressDialog(false, 1, true))
            {
                progress.set_PlotMsgString(PlotMessageIndex.DialogTitle, "Печать листа");
                progress.set_PlotMsgString(PlotMessageIndex.CancelJobButtonMessage, String.Format(" Печатается лист : {0}", layout_name));
                progress.set_PlotMsgString((PlotMessageIndex)8, "Отмена печати");
                progress.set_PlotMsgString(PlotMessageIndex.SheetProgressCaption, "Выполнение печати:");
                progress.LowerPlotProgressRange = 0;
                progress.UpperPlotProgressRange = 100;
                progress.PlotProgressPos = 0;
                progress.OnBeginPlot();
                progress.IsVisible = true;
                // Engine calls nest as plot, document, page and graphics, and each is closed in
                // reverse order.
                engine.BeginPlot(progress, null);
                // One copy is plotted, and printing to a file is switched on only when filename is
                // non-empty.
                engine.BeginDocument(plot_info, DocumentName, null, 1, !String.IsNullOrEmpty(filename), filename);
                progress.OnBeginSheet();
                progress.LowerSheetProgressRange = 0;
                progress.UpperSheetProgressRange = 100;
                progress.SheetProgressPos = 0;
                using (PlotPageInfo plot_page_info = new PlotPageInfo())
                {
                    engine.BeginPage(plot_page_info, plot_info, true, null);
                    engine.BeginGenerateGraphics(null);
                    // The sheet bar is set by hand to 0, 50 and 100 around graphics generation; no
                    // finer progress is reported.
                    progress.SheetProgressPos = 50;
                    engine.EndGenerateGraphics(null);
                    engine.EndPage(null);
                }
                progress.SheetProgressPos = 100;
                progress.OnEndSheet();
                engine.EndDocument(null);
                progress.PlotProgressPos = 100;
                progress.OnEndPlot();
                engine.EndPlot(null);
            }
        }
    }

    }
}
