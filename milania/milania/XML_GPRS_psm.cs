/*
 * Reads LandXML surfaces into point and triangle collections and reports progress on a shared
 * loader form. Show_XML_Loader creates the static form once and must run before Read_LandXML or
 * ADD_DATA_POV, which use its progress bar and timer without a null check. Read_LandXML streams
 * the file and collects P points per Surface. It hands each filled surface to ADD_DATA_POV, which
 * resolves every triangle's three vertices by point id through a binary search, drops triangles it
 * cannot resolve, stores the surface's bounding box and, for type 2 groups, gathers horizontal
 * levels.
 */
using colodec_table;
using Microsoft.Office.Interop.Excel;
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Kernel;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using System.Linq;
using System.IO;

namespace milania
{
    public static class xml_function
    {
        /// <summary>
        /// Loader form shared by all methods; it is created once in Show_XML_Loader and then
        /// reused.
        /// </summary>
        public static FrmDiaZem Frm;

        static xml_function()
        {
        }
        public static void Show_XML_Loader(string RootFolder)
        {
            if (Frm == null)
            {
                Frm = new FrmDiaZem();
            }
            Frm.Show();
            Frm.PathRoot.ToolTipText = RootFolder;
            Frm.PathRoot.Text = RootFolder;
        }


        /// <summary>
        /// Lists the names of files whose extension is .xml in any letter case and that contain a
        /// LandXML element; a missing folder gives an empty list. Folder is joined to the name
        /// without a separator, so it must end with one.
        /// </summary>
        public static List<string> LoadLisFile(string Folder)
        {
            List<string> lss = new List<string>();
            if (!Directory.Exists(Folder))
            {
                return lss;
            }
            DirectoryInfo imageInfo = new DirectoryInfo(Folder);
            foreach (FileInfo file in imageInfo.GetFiles())
            {
                if (file.Extension.ToUpper() != ".XML" || !Is_LandXML(Folder+ file.Name))
                {
                    continue;
                }
                lss.Add(file.Name);
            }
            return lss;
        }
        /// <summary>
        /// Streams elements until one named LandXML in any letter case appears; a missing file,
        /// malformed XML or no such element gives false. With XmlResolver null, external resources
        /// are not resolved.
        /// </summary>
        public static bool Is_LandXML(string FileName)
        {
            if (!File.Exists(FileName))
            {
                return false;
            }
            XmlReader reader = new XmlTextReader(FileName) { XmlResolver = null };
            if (reader == null)
            {
                return false;
            }
            try
            {
                while (reader.Read())
                {
                    if (reader.NodeType == XmlNodeType.Element && reader.Name.ToUpper() == "LANDXML")
                    {
                        return true;
                    }
                }
            }
            catch (XmlException)
            {
                return false;
            }
            return false;
        }


        /// <summary>
        /// Resolves each triangle of pov against its points and removes the failures. It then
        /// stores the bounding box of the kept vertices in pov.Range and appends pov to
        /// dataXML.Povs, creating the list if needed.
        /// </summary>
        public static void ADD_DATA_POV(psm_local_povs pov, ref Data_LandXML dataXML, bool asRed)
        {
            Frm.pBar.Visible = true;
            Frm.pBar.Maximum = pov.trgs.Count((piket x) => true);
            // Bounding box accumulator: the outer point starts at the largest double and keeps the
            // minimum, and its base starts at the smallest and keeps the maximum; if no triangle
            // survives, Range keeps these extremes.
            piket post1 = new piket(double.MaxValue, double.MaxValue, null, null, new piket(double.MinValue, double.MinValue, null, null, null, null, ""), null, "");
            // The count is re-evaluated on each pass, so the loop follows the list as it shrinks,
            // while the progress maximum keeps the starting count.
            for (int i = 0; i < pov.trgs.Count((piket x) => true); i++)
            {
                // Progress is refreshed every 100 triangles.
                if (i % 100 == 0)
                {
                    Frm.pBar.Value = i;
                    Frm.RepGlobal.Text = "обработка " + i + " из " + (Frm.pBar.Maximum);
                    Frm.RepGlobal.Invalidate();
                }
                piket item = pov.trgs[i];
                if (!xml_function.Fill_Data_Trg(ref pov.piks, ref item, asRed))
                {
                    pov.trgs.RemoveAt(i);
                    // Stepping back keeps the element that slid into index i from being skipped.
                    i--;
                }
                else
                {
                    // A triangle's vertices are the item, its base and its base's base.
                    piket[] itemArray = new piket[] { item, item.@base, item.@base.@base };
                    for (int j = 0; j < 3; j++)
                    {
                        post1.x = Math.Min(post1.x, itemArray[j].x);
                        post1.y = Math.Min(post1.y, itemArray[j].y);
                        post1.@base.x = Math.Max(post1.@base.x, itemArray[j].x);
                        post1.@base.y = Math.Max(post1.@base.y, itemArray[j].y);
                    }
                }
            }
            if (dataXML.Povs == null)
            {
                dataXML.Povs = new List<psm_local_povs>();
            }
            pov.Range = new piket(post1.x, post1.y, null, null, post1.@base, null, "");
            dataXML.Povs.Add(pov);

            Frm.pBar.Value = Frm.pBar.Minimum;
            Frm.RepGlobal.Text = "";
            Frm.pBar.Visible = false;
        }
        /// <summary>
        /// Groups of Type 2 also get horizontal levels. A named Surface start element begins a new
        /// surface only when the current one already has points and triangles, and the current one
        /// is flushed first. Otherwise points keep going into the current surface under its first
        /// name.
        /// </summary>
        public static void Read_LandXML(string FileName, ref Groupe_Povs GP)
        {
            bool isRed = GP.Type == 2;
            if (!File.Exists(FileName))
            {
                return;
            }
            XmlReader reader = new XmlTextReader(FileName) { XmlResolver = null };
            Data_LandXML Dxml = new Data_LandXML(FileName);
            psm_local_povs pov = null;
            int i = 0, j = 0;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element && reader.Name == "Surface" && reader.IsStartElement())
                {
                    reader.MoveToAttribute("name");
                    if (reader.Value != "")
                    {
                        if (pov == null)
                        {
                            pov = new psm_local_povs(reader.Value, Dxml);
                        }
                        if (pov.piks.Count((piket x) => true) > 0 && pov.trgs.Count((piket x) => true) > 0)
                        {
                            ADD_DATA_POV(pov, ref Dxml, isRed);
                            pov = new psm_local_povs(reader.Value, Dxml);
                        }
                    }
                    // i counts every Surface element, named or not, and j counts accepted points;
                    // both appear in the closing message.
                    i++;
                }
                if (pov == null) continue;
                // P elements are read only after a surface has been started.
                if (!(reader.Name == "P")) continue;
                reader.MoveToAttribute("id");
                if (reader.Value != "")
                {
                    string id = reader.Value.ToString().Trim();
                    // Moves from the P element to its text, which holds the coordinates.
                    reader.Read();
                    reader.MoveToContent();
                    if (reader.Value != "")
                    {
                        // Both '.' and ',' become the current culture's decimal separator so that
                        // TryParse reads either form. Values must be split by single spaces,
                        // exactly three must result, and they are taken as X, Y and height in that
                        // order.
                        string rep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                        string[] coords = reader.Value.Trim().Replace(".", rep).Replace(",", rep).Split(new char[] { ' ' });
                        if (coords.Length == 3)
                        {
                            double X = 0;
                            double Y = 0;
                            double H = 0;
                            bool b = double.TryParse(coords[0], out X);
                            b = b && double.TryParse(coords[1], out Y);
                            b = b && double.TryParse(coords[2], out H);
                            if (b)
                            {
                                piket p = new piket(X, Y, new descrH(H, "не определен"), null, null, null, "");
                                int intid = p.intID;
                                // A non-numeric id leaves intid at 0, because TryParse writes 0 on
                                // failure.
                                int.TryParse(id, out intid);
                                p.intID = intid;
                                pov.piks.Add(p);
                                j++;
                            }
                        }
                    }
                }
            }
            MessageBox.Show("Поверхностей = "+i.ToString() + "\n Точек = "+j.ToString());
            // The last surface has no Surface element after it, so it is flushed here under the
            // same condition.
            if (pov != null && pov.piks.Count((piket x) => true) > 0 && pov.trgs.Count((piket x) => true) > 0)
            {
                ADD_DATA_POV(pov, ref Dxml, isRed);
            }
            // The source is added to GP only when at least one surface was stored.
            if (Dxml.Povs.Count > 0)
            {
                GP.Sources.Add(Dxml);
            }
            Frm.timer1.Enabled = true;
        }
        /// <summary>
        /// Returns the index of key in piks, which must be sorted ascending by intID, or -1. With
        /// ids 2, 5, 9 and key 9, center 1 holds 5, begin becomes 2, and center 2 matches. With key
        /// 4, the range narrows to begin 1 and end 0, giving -1.
        /// </summary>
        public static int BinarySearch(arrPikets piks, int key)
        {
            bool search = false;
            int end = piks.Count((piket x) => true) - 1;
            int begin = 0;
            int centerpoint = (end + begin) / 2;
            while (!search && end >= begin)
            {
                if (key == piks.ElementAt<piket>(centerpoint).intID)
                {
                    search = true;
                }
                else if (key < piks.ElementAt<piket>(centerpoint).intID)
                {
                    end = centerpoint - 1;
                }
                else
                {
                    begin = centerpoint + 1;
                }
                centerpoint = (end + begin) / 2;
            }
            if (!search)
            {
                return -1;
            }
            return centerpoint;
        }
        /// <summary>
        /// Returns the three points in id1, id2, id3 order, or null if any id is missing.
        /// </summary>
        public static List<piket> FindBy3Id_c(arrPikets piks, int id1, int id2, int id3)
        {
            int A = xml_function.BinarySearch(piks, id1);
            int B = xml_function.BinarySearch(piks, id2);
            int C = xml_function.BinarySearch(piks, id3);
            if (A != -1 && B != -1 && C != -1)
            {
                return new List<piket>()
                {
                    piks.ElementAt<piket>(A),
                    piks.ElementAt<piket>(B),
                    piks.ElementAt<piket>(C)
                };
            }
            return null;
        }
        /// <summary>
        /// Copies position and height from the matched points into the triangle's three vertex
        /// objects and returns true once three matches are made; it returns false when any id is
        /// missing.
        /// </summary>
        public static bool Fill_Data_Trg(ref arrPikets piks, ref piket trg, bool AsRed)
        {
            List<piket> pt = xml_function.FindBy3Id_c(piks, trg.intID, trg.@base.intID, trg.@base.@base.intID);
            if (pt != null)
            {
                piket[] itemArray = new piket[] { trg, trg.@base, trg.@base.@base };
                int num = 0;
                for (int i = 0; i < 3; i++)
                {
                    for (int j = 0; j < 3; j++)
                    {
                        if (itemArray[j].intID == pt[i].intID)
                        {
                            itemArray[j].x = pt[i].x;
                            itemArray[j].y = pt[i].y;
                            itemArray[j].H1 = pt[i].H1;
                            num++;
                        }
                        // With all three vertices filled, the height range widens to whole
                        // numbers: heights 101.3, 102.7 and 101.9 give 101 and 103. With AsRed,
                        // levels 101, 101.2 and so on below 103 are tried, and each non-null
                        // pGetPlanGorizontal result is kept in trg.HORIZONTAL.
                        if (num == 3)
                        {
                            double MinH = itemArray[0].H1.H;
                            MinH = Math.Min(MinH, itemArray[1].H1.H);
                            MinH = Math.Min(MinH, itemArray[2].H1.H);
                            double MaxH = itemArray[0].H1.H;
                            MaxH = Math.Max(MaxH, itemArray[1].H1.H);
                            MaxH = Math.Max(MaxH, itemArray[2].H1.H);
                            MinH = Math.Truncate(MinH);
                            MaxH = Math.Truncate(MaxH) + 1;
                            if (AsRed)
                            {
                                for (double istH = MinH; istH < MaxH; istH += 0.2)
                                {
                                    piket horPost = trg.pGetPlanGorizontal(istH);
                                    if (horPost != null)
                                    {
                                        if (trg.HORIZONTAL == null)
                                        {
                                            trg.HORIZONTAL = new List<piket>();
                                        }
                                        trg.HORIZONTAL.Add(horPost);
                                    }
                                }
                            }
                            return true;
                        }
                        else
                        {
                            continue;
                        }
                    }
                }
            }
            return false;
        }
    }
    /// <summary>
    /// Static holders for a file name and a surface group, shared state with no logic of its own.
    /// </summary>
    public static class LOAD_INFO
    {
        public static string FileName;

        public static Groupe_Povs GP;
    }
}
