/*
 * Plots the model-space layout of the active drawing through a PDF plotter configuration to a
 * file. Test1 locks the active document and opens the block table, model space and its layout in
 * one transaction, then hands the layout to SetPlotSettingsAndPrint. That method copies the
 * layout's plot settings, picks paper through SetClosestMediaName, sets units, origin, a custom
 * scale, rotation and a window area converted by acedTrans, and calls PrintLayout once per copy.
 * PrintLayout switches BACKGROUNDPLOT off for the job and restores it, and Print drives the plot
 * engine and progress dialog through their begin/end sequence. DocumentName is set by Test1 and
 * read by Print.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.PlottingServices;
using System;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.Geometry;
using System.Text.RegularExpressions;
using System.Collections.Specialized;

namespace milania.AutocadTestProject
{
    /// <summary>
    /// Loaded by AutoCAD as an extension application; Initialize and Terminate do nothing, so all
    /// work starts from Test1.
    /// </summary>
    public class AutocadTest : IExtensionApplication
    {
        #region acedTrans

        /// <summary>
        /// Two bindings to the same native acedTrans entry point, one in accore.dll and one in
        /// acad.exe; the wrapper below picks one at run time.
        /// </summary>
        [DllImport("accore.dll", EntryPoint = "acedTrans", CallingConvention = CallingConvention.Cdecl)]
        private static extern int acedTrans13(double[] point, IntPtr fromRb, IntPtr toRb, int disp, double[] result);

        [DllImport("acad.exe", EntryPoint = "acedTrans", CallingConvention = CallingConvention.Cdecl)]
        private static extern int acedTrans12(double[] point, IntPtr fromRb, IntPtr toRb, int disp, double[] result);

        /// <summary>
        /// Calls the accore.dll binding when the AutoCAD major version is above 12 and the acad.exe
        /// one otherwise; DllImport resolves a library only on first call, so the unused one is
        /// never loaded.
        /// </summary>
        private static int acedTrans(double[] point, IntPtr fromRb, IntPtr toRb, int disp, double[] result)
        {
            if (Autodesk.AutoCAD.ApplicationServices.Core.Application.Version.Major > 12)
                return acedTrans13(point, fromRb, toRb, disp, result);
            return acedTrans12(point, fromRb, toRb, disp, result);
        }

        #endregion acedTrans

        /// <summary>
        /// Passed as the document name to BeginDocument in Print; it stays null unless Test1 has
        /// run first.
        /// </summary>
        public string DocumentName;

        public void Test1()
        {
            // Multiplies the denominator of the custom print scale, so a value of 1 gives 1 :
            // 1.004.
            double scale = 1;

            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            DocumentName = doc.Name;
            try
            {

                // The lock and transaction stay open for the whole plot, so the layout object
                // remains valid while it is read and printed.
                using (DocumentLock docutment_lock = doc.LockDocument())
                using (Transaction transaction = doc.TransactionManager.StartTransaction())
                {
                    Database db = doc.Database;
                    using (BlockTable block_table = transaction.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable)
                    {
                        // The as-casts give null on a wrong type; each null becomes an exception
                        // that the catch below reports.
                        if (block_table == null) throw new System.Exception("block table is null");
                        using (BlockTableRecord model_space = transaction.GetObject(block_table[BlockTableRecord.ModelSpace], OpenMode.ForRead) as BlockTableRecord)
                        {
                            if (model_space == null) throw new System.Exception("model space is null");
                            // LayoutId of model space is the Model layout, so layout.ModelType is
                            // true and the PlotSettings built from it are model-space settings.
                            using (Layout layout = transaction.GetObject(model_space.LayoutId, OpenMode.ForRead) as Layout)
                            {
                                if (layout == null) throw new System.Exception("layout is null");
                                SetPlotSettingsAndPrint("DWG to PDF.pc3", layout, scale);
                            }
                        }
                    }
                    // Only reads happen here; plot settings are applied to a copy, so committing
                    // changes nothing in the drawing.
                    transaction.Commit();
                }
            }
            catch (System.Exception ex)
            {
                // Every failure, including an unknown paper format or a busy plotter, ends as one
                // command-line message and is not rethrown.
                doc.Editor.WriteMessage("Exception: " + ex.Message);
            }
        }

        /// <summary>
        /// Печать макета
        /// </summary>
        /// <param name="layout">Макет печати</param>
        /// <param name="plotter_name">Имя плоттера</param>
        /// <param name="scale">Масштаб печати</param>
        /// <param name="copy_count">Количество копий</param>
        public void SetPlotSettingsAndPrint(string plotter_name, Layout layout, double scale, int copy_count = 1)
        {
            PlotSettingsValidator psv = PlotSettingsValidator.Current;

            //using layout object
            using (PlotSettings ps = new PlotSettings(layout.ModelType))
            {
                // Works on a copy, so the layout keeps its own page setup; the copy reaches the
                // plot only through PlotInfo.OverrideSettings.
                ps.CopyFrom(layout);

                // The device must be set and the lists refreshed before media names are queried,
                // because the media list depends on the configuration.
                psv.SetPlotConfigurationName(ps, plotter_name, null);
                psv.RefreshLists(ps);

                // Also sets the plot rotation on ps to Degrees000 or Degrees090, which the
                // rotation step below reads.
                string closest_media_name = SetClosestMediaName(ps, new Point2d(210, 297));
                if (string.IsNullOrEmpty(closest_media_name))
                {
                    throw new System.Exception("Paper format not found");
                }
                psv.SetPlotPaperUnits(ps, PlotPaperUnit.Millimeters);
                psv.SetPlotOrigin(ps, Point2d.Origin);
                psv.SetUseStandardScale(ps, false);
                psv.SetCustomPrintScale(ps, new CustomScale(1, 1.004 * scale));
                // Turns the chosen rotation a further half turn: Degrees000 becomes Degrees180 and
                // Degrees090 becomes Degrees270.
                psv.SetPlotRotation(ps, ps.PlotRotation == PlotRotation.Degrees000 ? PlotRotation.Degrees180 : PlotRotation.Degrees270);

                Point3d start_point = new Point3d(0.126985232607694, -0.501646732562222, 0);
                Point3d end_point = new Point3d(10500.1269852326, 14849.4983532674, 0);

                // The two TypedValues choose the source and target systems for acedTrans, which
                // receives them by their unmanaged pointers.
                ResultBuffer rbFrom = new ResultBuffer(new TypedValue(5003, 0)), //coordinate system
                    rbTo = new ResultBuffer(new TypedValue(5003, 2));

                // acedTrans writes three doubles into each array; with disp 0 the input is treated
                // as a point, and only X and Y feed the 2D window.
                double[] start_wcs_point = new double[3], end_wcs_point = new double[3];
                acedTrans(start_point.ToArray(), rbFrom.UnmanagedObject, rbTo.UnmanagedObject, 0, start_wcs_point);
                acedTrans(end_point.ToArray(), rbFrom.UnmanagedObject, rbTo.UnmanagedObject, 0, end_wcs_point);

                psv.SetPlotWindowArea(ps, new Extents2d(start_wcs_point[0], start_wcs_point[1], end_wcs_point[0], end_wcs_point[1]));

                // Set after the window area, so the plot uses the area defined just above.
                psv.SetPlotType(ps, Autodesk.AutoCAD.DatabaseServices.PlotType.Window);
                //toggle lineweights

                ps.PrintLineweights = true;
                // Each copy is a separate plot job to the same fixed path, so every pass writes
                // that file again.
                for (int i = 0; i < copy_count; i++)
                {
                    PrintLayout(ps, layout.ObjectId, layout.LayoutName, @"c:\test\test.pdf");
                }
            }
        }

        /// <summary>
        /// Best candidate so far: canonical media name, absolute area difference from the target,
        /// and rotation.
        /// </summary>
        private class SelectedMedia
        {
            public double Offset = 0;
            public string Name = "";
            public PlotRotation Rotation = PlotRotation.Degrees000;

            public void Update(string name, double offset, PlotRotation rotation_type)
            {
                Name = name;
                Offset = offset;
                Rotation = rotation_type;
            }
        }

        /// <summary>
        /// Выбирает ближайший формат листа для pc3 файла
        /// </summary>
        /// <param name="ps">Настройки плоттера</param>
        /// <param name="need_layout_size">Требуемый размер страницы (мм)</param>
        /// <param name="match_printable_area">Учитывать поля печати</param>
        /// <returns>Имя выбранного формата</returns>
        public string SetClosestMediaName(PlotSettings ps, Point2d need_layout_size, bool match_printable_area = true)
        {
            PlotSettingsValidator psv = PlotSettingsValidator.Current;
            psv.SetUseStandardScale(ps, false);
            psv.SetStdScaleType(ps, StdScaleType.ScaleToFit);
            psv.RefreshLists(ps);

            StringCollection media_collection = psv.GetCanonicalMediaNameList(ps);
            // An empty Name means no candidate yet, so the first media always becomes the initial
            // best.
            var min_object = new SelectedMedia() { Offset = 0, Name = "", Rotation = PlotRotation.Degrees000 };
            foreach (string start_media_name in media_collection)
            {
                double initial_x = 0, initial_y = 0;
                bool is_locale_names = true;
                try
                {
                    // Size is first parsed from the locale name text; if parsing throws, the media
                    // is set on ps and its paper size read in millimetres instead.
                    string locale_media_name = psv.GetLocaleMediaName(ps, start_media_name);
                    Point2d point = GetSizeByLocaleMediaName(locale_media_name);
                    initial_x = point.X;
                    initial_y = point.Y;
                }
                catch
                {
                    psv.SetCanonicalMediaName(ps, start_media_name);
                    psv.SetPlotPaperUnits(ps, PlotPaperUnit.Millimeters);
                    initial_x = ps.PlotPaperSize.X;
                    initial_y = ps.PlotPaperSize.Y;
                    is_locale_names = false;
                }

                // Rotates 90 degrees when either side, with 0.1 mm tolerance, is shorter than
                // required; for a 210 by 297 target, paper 297 by 210 gives 210.1 < 297, so
                // Degrees090.
                var rotation_type = initial_x + 0.1 < need_layout_size.X || initial_y + 0.1 < need_layout_size.Y ? PlotRotation.Degrees090 : PlotRotation.Degrees000;
                // Compares areas only, e.g. 297 by 420 against 210 by 297 gives 124740 - 62370 =
                // 62370.
                var offset = Math.Abs(initial_x * initial_y - need_layout_size.X * need_layout_size.Y);
                if (string.IsNullOrEmpty(min_object.Name) || offset < min_object.Offset)
                {
                    min_object.Update(start_media_name, offset, rotation_type);
                }

                // Rotated paper that is still too small after swapping sides is skipped here,
                // though the nominal check above may already have recorded it.
                if (rotation_type == PlotRotation.Degrees090 && (initial_y < need_layout_size.X || initial_x < need_layout_size.Y))
                {
                    continue;
                }
                // Parsed sizes are replaced by the size of the media actually set on ps, so
                // margins below belong to the same media.
                if (is_locale_names)
                {
                    psv.SetCanonicalMediaName(ps, start_media_name);
                    psv.SetPlotPaperUnits(ps, PlotPaperUnit.Millimeters);
                    initial_x = ps.PlotPaperSize.X;
                    initial_y = ps.PlotPaperSize.Y;
                }
                // Subtracts both margins from each side, so the printable area rather than the
                // sheet is compared.
                if (match_printable_area)
                {
                    initial_x -= ps.PlotPaperMargins.MinPoint.X + ps.PlotPaperMargins.MaxPoint.X;
                    initial_y -= ps.PlotPaperMargins.MinPoint.Y + ps.PlotPaperMargins.MaxPoint.Y;
                }
                offset = Math.Abs(initial_x * initial_y - need_layout_size.X * need_layout_size.Y);
                if (string.IsNullOrEmpty(min_object.Name) || offset < min_object.Offset)
                {
                    min_object.Update(start_media_name, offset, rotation_type);
                    // A difference under 0.01 counts as an exact match and stops the search.
                    if (Math.Abs(min_object.Offset) < 0.01) break;
                }
            }
            // The loop leaves ps on whichever media it visited last, so the best one and its
            // rotation are set again before returning its locale name.
            psv.SetCanonicalMediaName(ps, min_object.Name);
            psv.SetPlotRotation(ps, min_object.Rotation);
            return psv.GetLocaleMediaName(ps, min_object.Name);
        }

        private Point2d GetSizeByLocaleMediaName(string locale_media_name)
        {
            // Expects text, then an opening parenthesis, a number, non-digits, a second number,
            // non-digits and a closing parenthesis at the end; "Sheet (210,00 x 297,00 MM)" yields
            // 210 and 297.
            Regex regex = new Regex(@"^.+?\((\d+(?:[,.]\d*)?)[^\d]+(\d+(?:[,.]\d*)?)[^\d]+\)$");
            if (!regex.IsMatch(locale_media_name))
            {
                // Wrapping lets a bare size string match; if it still does not match, indexing
                // matchers[0] throws and the caller falls back to the set media's size.
                locale_media_name = string.Format("temp({0})", locale_media_name);
            }
            MatchCollection matchers = regex.Matches(locale_media_name);
            // Commas become dots and parsing uses the invariant culture, so "210,5" gives 210.5 on
            // any locale.
            double media_width =
                Convert.ToDouble(matchers[0].Groups[1].Value.Replace(",", "."), System.Globalization.NumberFormatInfo.InvariantInfo);
            double media_height =
                Convert.ToDouble(matchers[0].Groups[2].Value.Replace(",", "."), System.Globalization.NumberFormatInfo.InvariantInfo);
            return new Point2d(media_width, media_height);
        }

        public void PrintLayout(PlotSettings plot_settings, ObjectId layout_id, string layout_name, string filename = "")
        {
            // Saved before anything can throw, so the finally block restores the user's value.
            object background_plot = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("BACKGROUNDPLOT");

            try
            {
                // 0 keeps this plot in the foreground.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("BACKGROUNDPLOT", 0);
                // Raises the exception after BACKGROUNDPLOT was changed; the finally block still
                // restores it.
                if (PlotFactory.ProcessPlotState != ProcessPlotState.NotPlotting)
                {
                    throw new System.Exception("Плоттер в данный момент занят");
                }

                using (PlotInfo plot_info = new PlotInfo())
                {
                    plot_info.Layout = layout_id;

                    // The override applies ps to this plot only, leaving the layout's stored
                    // settings unchanged.
                    plot_info.OverrideSettings = plot_settings;
                    Print(layout_name, plot_info, filename);
                }
            }
            finally
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("BACKGROUNDPLOT", background_plot);
            }
        }

        protected void Print(string layout_name, PlotInfo plot_info, string filename)
        {

            using (PlotInfoValidator pc_validator = new PlotInfoValidator())
            {
                // Validate must run before plotting; with matching enabled it may replace media
                // the device lacks.
                pc_validator.MediaMatchingPolicy = MatchingPolicy.MatchEnabled;
                pc_validator.Validate(plot_info);
            }

            // Engine calls must nest as BeginPlot, BeginDocument, BeginPage,
            // Begin/EndGenerateGraphics, EndPage, EndDocument, EndPlot, with the dialog's On calls
            // bracketing the same stages.
            using (PlotEngine pe = PlotFactory.CreatePublishEngine())
            using (PlotProgressDialog ppd = new PlotProgressDialog(false, 1, true))
            {
                ppd.set_PlotMsgString(PlotMessageIndex.DialogTitle, "Печать листа");
                ppd.set_PlotMsgString(PlotMessageIndex.CancelJobButtonMessage, String.Format(" Печатается лист : {0}", layout_name));
                ppd.set_PlotMsgString(PlotMessageIndex.MessageCount, "Отмена печати");
                ppd.set_PlotMsgString(PlotMessageIndex.SheetProgressCaption, "Выполнение печати:");

                ppd.LowerPlotProgressRange = 0;
                ppd.UpperPlotProgressRange = 100;
                ppd.PlotProgressPos = 0;

                // Specify the plot progress dialog object to use
                // during background publishing.
                ppd.OnBeginPlot();
                ppd.IsVisible = true;

                pe.BeginPlot(ppd, null);
                // One copy; plots to a file only when filename is not empty, using it as the
                // output path.
                pe.BeginDocument(plot_info, DocumentName, null, 1, !String.IsNullOrEmpty(filename), filename);
                ppd.OnBeginSheet();

                ppd.LowerSheetProgressRange = 0;
                ppd.UpperSheetProgressRange = 100;
                ppd.SheetProgressPos = 0;

                using (PlotPageInfo plot_page_info = new PlotPageInfo())
                {
                    // true marks this page as the last page of the document.
                    pe.BeginPage(plot_page_info, plot_info, true, null);

                    pe.BeginGenerateGraphics(null);

                    // 50 is only a displayed midpoint between generating and finishing the
                    // graphics.
                    ppd.SheetProgressPos = 50;

                    pe.EndGenerateGraphics(null);
                    // Finish the sheet
                    pe.EndPage(null);
                }
                ppd.SheetProgressPos = 100;
                ppd.OnEndSheet();

                // Finish the document
                pe.EndDocument(null);

                // Finish the plot
                ppd.PlotProgressPos = 100;
                // The dialog is closed out before the engine ends the plot, mirroring the order in
                // which both were started.
                ppd.OnEndPlot();
                pe.EndPlot(null);
            }
        }

        public void Initialize()
        {
        }

        public void Terminate()
        {
        }
    }
}
