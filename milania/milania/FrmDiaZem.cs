/*
 * Lets the user pick a root folder whose "plan" and "exst" sub-folders hold LandXML files, and
 * lists those files in a tree. Checking a file reads it into one of two surface groups held in
 * psm_vars, and its surfaces then appear in a checkbox list. The list's check marks set
 * user_Select, and its selection sets the single Active highlight. A picture box draws the
 * triangles of every loaded surface, with optional contours and elevation labels, using a shared
 * pan and zoom state (km, PntCenter, PntOldCentr) that the mouse handlers change and each timer
 * tick repaints. OK copies the triangles of the selected surfaces into the global triangle list,
 * writes one record file per group and clears both groups.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using obmevel.psm_knl;
using psm_atm;
using obmevel.psm_knl.psm_Kernel;


namespace milania
{
    /// <summary>
    /// Surface-loading dialog. The two roots "plan" (proposed, Pov_Red) and "exst" (existing,
    /// Pov_Blk) are kept in parallel throughout: index 0 of every two-element array is Pov_Blk and
    /// index 1 is Pov_Red, except the tree, where node 0 is the proposed surface.
    /// </summary>
    public class FrmDiaZem : Form
    {
        /// <summary>
        /// Designer container. timer1 is created inside it, and Dispose releases it together with
        /// the form.
        /// </summary>
        private IContainer components;
        public ToolStrip toolStrip1;
        public ToolStripButton toolStripButton1;
        public ToolStripTextBox PathRoot;
        public StatusStrip statusStrip1;
        public Panel panel1;
        public TreeView TreeFiles;
        public Splitter splitter1;
        public Panel panel2;
        public StatusStrip statusStrip2;
        public ToolStripProgressBar pBar;
        public ToolStripStatusLabel RepGlobal;
        public Splitter splitter2;
        public Panel panel3;
        public Button button2;
        public Button button1;
        public Panel panel4;
        public PictureBox planBox;
        public ListView ListPovs;
        public ToolStripStatusLabel Rep_Local;
        public Timer timer1;
        private ToolStripStatusLabel toolStripStatusLabel2;
        private ToolStripStatusLabel toolStripStatusLabel1;
        private CheckBox Include;
        private Label label1;
        private ToolStripButton ShowTxt;
        private ToolStripButton ShowGor;



        /// <summary>
        /// Surface list of the tree node most recently selected after its file was read.
        /// AfterSelect and Indicate_Pov_Default set Active on its first element, and it stays null
        /// until such a node is selected.
        /// </summary>
        List<psm_local_povs> ActivePovs;


        /// <summary>
        /// Pixels per world unit. It starts at 1, the wheel multiplies or divides it by 2 within
        /// (0, 4000], and a double-click sets it so the whole extent fits the box.
        /// </summary>
        private double km = 1;
        /// <summary>
        /// Last cursor position over the box, used as the fixed point of a wheel zoom. MouseMove
        /// sets it, and the first timer tick sets it to the box centre if it is still null.
        /// </summary>
        private Point? PntMouse = null;
        /// <summary>
        /// Last pixel seen by MouseMove, kept so that repeated events at the same position can be
        /// dropped.
        /// </summary>
        private Point OldPntPixel;
        /// <summary>
        /// Screen pixel where global_Center is drawn. Every world-to-screen conversion in
        /// Draw_Image and TransformPixelRange is an offset from this point.
        /// </summary>
        private Point PntCenter;      //Положение знака картинки
        /// <summary>
        /// Set by a left or middle MouseDown and cleared by MouseUp or a right click. MouseMove
        /// pans only while it is true.
        /// </summary>
        private bool CanMovePrObj;   //Признак необходимости перемещения графического объекта
        /// <summary>
        /// Cursor position at the start of a drag. Picture_Sys_Move measures the pan from here.
        /// </summary>
        private Point PntGetMouse;    //Точка захвата монитора
        /// <summary>
        /// PntCenter at the start of a drag. MouseUp and image_Scale update it so that the next
        /// drag starts from the current view.
        /// </summary>
        private Point PntOldCentr;    //Старое положение знака картинки



        /// <summary>
        /// The wheel handler is attached here, not in InitializeComponent. planBox_MouseEnter gives
        /// the box focus so that it receives wheel events.
        /// </summary>
        public FrmDiaZem()
        {
            InitializeComponent();
            planBox.MouseWheel += new System.Windows.Forms.MouseEventHandler(this.planBox_MouseWheel);
            INIT_RANGE();
        }

        /// <summary>
        /// Index of the surface picked by the last right click. Because it starts at 0 and is
        /// incremented before use, the first right click selects item 1, or item 0 when the list
        /// has a single item.
        /// </summary>
        private int IA = 0;
        void INIT_RANGE()
        {

        }

        /// <summary>
        /// Runs on every change of the path text, whether typed or set by the folder dialog, and
        /// rebuilds the tree from scratch. The groups in psm_vars are not cleared here, so surfaces
        /// read earlier stay loaded while their tree nodes disappear. ROOT_FOLDER set here is the
        /// folder that OK later writes psm_info.txt into.
        /// </summary>
        private void toolStripTextBox1_TextChanged(object sender, EventArgs e)
        {
            // Checkboxes are what TreeFiles_AfterCheck reacts to when deciding which file to read.
            TreeFiles.CheckBoxes = true;
            psm_vars.ROOT_FOLDER = (sender as ToolStripTextBox).Text;

            string str_slash = @"\";
            TreeFiles.Nodes.Clear();
            // Each root must contain "plan" and "exst" sub-folders. A node's Tag starts as the
            // full file path and is replaced by the list of surfaces once the file has been read.
            string[] paths = new string[] { psm_vars.ROOT_FOLDER + str_slash + "plan" + str_slash, psm_vars.ROOT_FOLDER + str_slash + "exst" + str_slash };
            TreeNode[] t = new TreeNode[] { new TreeNode("Проектируемая") ,
                                            new TreeNode("Существующая") };

            for (int i = 0; i < paths.Length; i++)
            {
                // The returned entries are appended to the folder path to build each Tag, so they
                // are names relative to that folder.
                List<string> lstFile = xml_function.LoadLisFile(paths[i]);
                for (int n = 0; n < lstFile.Count(); n++)
                {
                    TreeNode nd = new TreeNode(lstFile[n]);
                    nd.Tag = paths[i] + lstFile[n];
                    t[i].Nodes.Add(nd);

                }
            }


            TreeFiles.Nodes.AddRange(t);

        }

        /// <summary>
        /// Example of one record: a source whose FileName is f, with surfaces S1 and S3 selected
        /// and S2 not, gives the line "f:S1{pov}S3{pov}".
        /// </summary>
        private void button2_Click(object sender, EventArgs e)
        {
            // OK pushes every selected triangle from both groups into the global triangle list and
            // records one line per source in the form "file:name{pov}name{pov}...". A source with
            // nothing selected still writes "file:".
            Groupe_Povs[] GPov = new Groupe_Povs[] { psm_vars.Pov_Blk, psm_vars.Pov_Red };

            for (int k = 0; k < 2; k++)
            {
                foreach (var id in GPov[k].Sources)
                {
                    string file = id.FileName;
                    string name = file + ":";
                    foreach (var pov in id.Povs)
                    {
                        if (pov.user_Select)
                        {
                            name += (pov.Name + "{pov}");
                            foreach (var tg in pov.trgs)
                            {
                                // Each piket in trgs is one triangle, with its vertices at the
                                // piket itself, its @base and @base.@base, as Draw_Image reads
                                // them.
                                obmevel.psm_knl.psm_Global.psm_Vars.Treangles.Add(tg);
                            }

                        }
                    }
                    // k = 0 is Pov_Blk, so existing surfaces go to LandListBlk and proposed ones
                    // to LandListRed.
                    if (k == 0) psm_vars.LandListBlk.Add(name);
                    else psm_vars.LandListRed.Add(name);
                }
            }

            // The lists are written before both groups are cleared. Proposed surfaces
            // (LandListRed) go to plan\psm_info.txt and existing ones (LandListBlk) to
            // exst\psm_info.txt, overwriting any earlier file. Write errors are ignored.
            xmlLand_SaveReferenceToFile(psm_vars.ROOT_FOLDER);
            psm_vars.GPClear(psm_vars.Pov_Blk);
            psm_vars.GPClear(psm_vars.Pov_Red);
        }

        /// <summary>
        /// Static, so it can be called without a form instance. Each group file has its own try
        /// block, so a failure writing plan\psm_info.txt does not stop exst\psm_info.txt from being
        /// written.
        /// </summary>
        public static void xmlLand_SaveReferenceToFile(string RootPath)
        {
            try
            {
                string file_info = RootPath + @"\plan\psm_info.txt";
                // The path is built by plain concatenation, so RootPath is expected without a
                // trailing backslash, as toolStripTextBox1_TextChanged also assumes.
                using (System.IO.StreamWriter sw = new System.IO.StreamWriter(file_info, false))
                {
                    foreach (string ln in psm_vars.LandListRed)
                    {
                        sw.WriteLine(ln);
                    }
                }
            }
            catch { }
            try
            {
                string file_info = RootPath + @"\exst\psm_info.txt";
                using (System.IO.StreamWriter sw = new System.IO.StreamWriter(file_info, false))
                {
                    foreach (string ln in psm_vars.LandListBlk)
                    {
                        sw.WriteLine(ln);
                    }
                }
            }
            catch { }
        }

        private void button1_Click(object sender, EventArgs e)
        {
            // Cancel only hides the dialog. Loaded groups and selections stay as they are.
            this.Hide();
        }

        /// <summary>
        /// Only file nodes that have already been read (Tag is a surface list) change the shown
        /// list. Root nodes and unread files leave ListPovs as it was.
        /// </summary>
        private void TreeFiles_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if ((sender as TreeView).SelectedNode.Tag is List<psm_local_povs> pvs)
            {
                try
                {
                    // The try blocks cover a null or empty ActivePovs on the first selection.
                    ActivePovs.ElementAt(0).Active = false;
                }
                catch { }
                // The first surface of the previously shown file is deactivated above before the
                // new list takes its place, so its highlight does not linger.
                ActivePovs = (List<psm_local_povs>)(sender as TreeView).SelectedNode.Tag;
                Load_list_local(ActivePovs);
                try
                {
                    ActivePovs.ElementAt(0).Active = true;
                }
                catch { }
                

            }
        }

        /// <summary>
        /// Maps the "proposed" flag to a group: true gives Pov_Red and false gives Pov_Blk.
        /// </summary>
        public Groupe_Povs SelectZem(bool AsRed)
        {
            return AsRed ? psm_vars.Pov_Red : psm_vars.Pov_Blk;
        }

        /// <summary>
        /// Scans every file node in both roots, not only e.Node, and reads the first checked file
        /// that has not been read yet. Unchecking a file does nothing here, so its surfaces stay in
        /// its group, and checking a root node does not check its children.
        /// </summary>
        private void TreeFiles_AfterCheck(object sender, TreeViewEventArgs e)
        {
            TreeNodeCollection nodes = (sender as TreeView).Nodes;

            foreach (TreeNode n in nodes)
            {
                Groupe_Povs gr;
                // The proposed group is chosen by the node text, so renaming the tree roots breaks
                // this mapping.
                gr = SelectZem(n.Text == "Проектируемая");
                foreach (TreeNode b in n.Nodes)
                {
                    // A string Tag marks a file that has not been read yet, so each checked file
                    // is parsed only once. After one new file is read the method returns, and
                    // further unread checked files wait for the next check event.
                    if (b.Checked && !(b.Tag is List<psm_local_povs>))
                    {
                        // At this point Tag is still the full path that
                        // toolStripTextBox1_TextChanged stored.
                        string file_LandXML = (string)b.Tag;
                        xml_function.Read_LandXML(file_LandXML, ref gr);

                        // If the group has no sources after reading, the node keeps its string Tag
                        // and the loop moves on to the next checked file.
                        if (gr.Sources.Count() > 0)
                        {
                            // Read_LandXML is expected to append the file's data to the end of
                            // gr.Sources.
                            Data_LandXML dt = gr.Sources[gr.Sources.Count() - 1];


                            List<psm_local_povs> pvs = dt.Povs;
                            string c = pvs.Count().ToString();
                            // Once the count is added, the node text no longer equals the file
                            // name.
                            b.Text += (" [ " + c + " ]");
                            b.Tag = pvs;
                            // ListPovs.Tag records which source the list shows, and
                            // GetDataXMLByListPov reads it back.
                            ListPovs.Tag = dt;
                            Load_list_local(pvs);

                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Replaces every item in ListPovs with the surfaces of one file and shows each surface's
        /// stored user_Select as its check mark. A null list leaves ListPovs unchanged.
        /// </summary>
        void Load_list_local(List<psm_local_povs> pvs)
        {
            if (pvs == null) return;
            ListPovs.Items.Clear();
            foreach (psm_local_povs p in pvs)
            {
                string s1 = p.Name + "   [ " + p.trgs.ToString() + " ]";
                ListViewItem lv = new ListViewItem(s1);
                lv.Tag = p;
                lv.Checked = p.user_Select;
                ListPovs.Items.Add(lv);
            }
            // With an empty list, no default surface is marked.
            if (ListPovs.Items.Count>0) Indicate_Pov_Default();
        }

        /// <summary>
        /// Linear search of one source by surface name that returns the first match, or null when
        /// there is none.
        /// </summary>
        psm_local_povs GetPovByName(string povName, Data_LandXML dt)
        {
            foreach (psm_local_povs p in dt.Povs)
            {
                if (povName == p.Name)
                {
                    return p;
                }
            }
            return null;
        }

        /// <summary>
        /// Linear search of a group's sources by exact file name that returns the first match, or
        /// null.
        /// </summary>
        Data_LandXML GetDataXML_ByFileName(string FileName, Groupe_Povs GR)
        {
            foreach (Data_LandXML dt in GR.Sources)
            {
                if (FileName == dt.FileName)
                {
                    return dt;
                }
            }
            return null;
        }

        /// <summary>
        /// Marks the first surface of ActivePovs as Active so that Draw_Image highlights it with
        /// penActive.
        /// </summary>
        void Indicate_Pov_Default()
        {
            if (ActivePovs != null)
            {
                psm_local_povs pA = ActivePovs.ElementAt(0);
                if (pA!=null) pA.Active = true;
            }
        }

        private void ListPovs_SelectedIndexChanged_1(object sender, EventArgs e)
        {
            // Only one surface is highlighted across both groups: every Active flag is cleared
            // before the clicked one is set.
            psm_vars.Pov_Blk.ResetActive();
            psm_vars.Pov_Red.ResetActive();

            int Index = -1;
            // Nothing is selected while a right click clears the list's selection item by item, so
            // Index stays -1 and every surface is left inactive.
            if ((sender as ListView).SelectedIndices.Count > 0)
            {
                Index = (sender as ListView).SelectedIndices[0];
            }
            if (Index != -1)
            {
                ListViewItem itm = (sender as ListView).Items[Index];

                if (itm.Tag != null)
                {
                    if (itm.Tag is psm_local_povs)
                    {
                        (itm.Tag as psm_local_povs).Active = true;
                        // SelectCurrent holds the name that Include_CheckedChanged matches
                        // against, so this line links the checkbox under the view to the surface
                        // just picked.
                        SelectCurrent.Text = (itm.Tag as psm_local_povs).Name;
                    }
                }
            }
        }
        /// <summary>
        /// Finds the source shown in ListPovs by file name, searching Pov_Blk first and then
        /// Pov_Red. It returns null when ListPovs.Tag holds no source or neither group has that
        /// file.
        /// </summary>
        Data_LandXML GetDataXMLByListPov()
        {
            if (ListPovs.Tag is Data_LandXML dt)
            {
                string flnm = dt.FileName;
                return (GetDataXML_ByFileName(flnm, psm_vars.Pov_Blk) == null) ?
                    GetDataXML_ByFileName(flnm, psm_vars.Pov_Red) : GetDataXML_ByFileName(flnm, psm_vars.Pov_Blk);
            }
            return null;
        }

        /// <summary>
        /// Fires once per changed item, and each time it recounts both the local total (checked
        /// items of the shown file) and the project total (selected surfaces of all loaded files).
        /// Example: checked surfaces of 600 and 700 triangles show "Выбрано: 1 300 элементов.".
        /// </summary>
        private void listView1_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            // The flags are rebuilt from the checked items each time, so the list's checkboxes are
            // the source of truth for user_Select on the shown file.
            int i = 0;
            foreach(ListViewItem itm in (sender as ListView).Items)
            {
                if (itm.Tag is psm_local_povs)
                    (itm.Tag as psm_local_povs).user_Select=false;
            }
            foreach (ListViewItem itm in(sender as ListView).CheckedItems)
            {
                if (itm.Tag is psm_local_povs)
                {
                    i +=  (itm.Tag as psm_local_povs).trgs.Count();
                    (itm.Tag as psm_local_povs).user_Select = true;
                }
            }
            // The local count covers only the file currently in the list, while RepGlobal below
            // counts every source in both groups.
            Rep_Local.Text = "Выбрано: " + SpecVal(i) + " элементов.";
            {
                int i_ = 0;

                foreach (var id in psm_vars.Pov_Blk.Sources)
                {
                    foreach (var pov in id.Povs)
                    {
                        if (pov.user_Select)
                        {
                            i_ +=  pov.trgs.Count();
                        }
                    }
                }
                foreach (var id in psm_vars.Pov_Red.Sources)
                {
                    foreach (var pov in id.Povs)
                    {
                        if (pov.user_Select)
                        {
                            i_ += pov.trgs.Count();
                        }
                    }
                }

                RepGlobal.Text = "Выбрано всего для проекта: " + SpecVal(i_) + " элементов.";
            }
        }

        /// <summary>
        /// Counts above 1000 are grouped by three digits with spaces. For example, 1234567 becomes
        /// "1 234 567". A length that is a multiple of three gets a leading space, so 123456
        /// becomes " 123 456".
        /// </summary>
        string SpecVal(int t)
        {
            // The test is strict, so exactly 1000 stays "1000".
            if (t > 1000)
            {
                string s = t.ToString();
                int c3 = 0;
                int i_max = s.Length - 1;
                string s1 = "";
                for (int i = i_max; i >= 0; i--)
                {
                    // Digits are taken from the right. For 1300 the string grows as "0", "00", "
                    // 300" and then "1 300".
                    s1 = s[i] + s1;
                    c3++;
                    if (c3 == 3)
                    {
                        s1 = " " + s1;
                        c3 = 0;
                    }
                }
                return s1;
            }
            else return t.ToString();
        }

        /// <summary>
        /// Pov_Blk is drawn first, so proposed surfaces from Pov_Red paint over existing ones where
        /// they overlap.
        /// </summary>
        private void planBox_Paint(Object sender, PaintEventArgs e)
        {
            Groupe_Povs[] GPov = new Groupe_Povs[] { psm_vars.Pov_Blk, psm_vars.Pov_Red };

            Draw_Image(e.Graphics, GPov);
        }

        piket global_Range()
        {
            List<Data_LandXML>[] LstPovs = new List<Data_LandXML>[] { psm_vars.Pov_Blk.Sources, psm_vars.Pov_Red.Sources };

            // These are seeded with the opposite extremes so that the first surface sets both
            // bounds. The result is null when no surfaces are loaded. In a piket range, x and y
            // hold the minimum and @base holds the maximum.
            piket mnRange = new piket(double.MaxValue, double.MaxValue);
            piket mxRange = new piket(double.MinValue, double.MinValue);
            bool hs = false;

            for (int i = 0; i < 2; i++)
            {
                foreach (Data_LandXML dt in LstPovs[i])
                {
                    foreach (psm_local_povs p in dt.Povs)
                    {
                        hs = true;
                        mnRange.x = Math.Min(p.Range.x, mnRange.x);
                        mnRange.y = Math.Min(p.Range.y, mnRange.y);
                        mxRange.x = Math.Max(p.Range.@base.x, mxRange.x);
                        mxRange.y = Math.Max(p.Range.@base.y, mxRange.y);
                    }
                }
            }

            if (!hs) return null;

            return new piket(mnRange.x, mnRange.y, null, null, mxRange);
        }

        /// <summary>
        /// Midpoint of the global range. Example: x from 100 to 300 and y from 50 to 150 give (200,
        /// 100). It returns null when nothing is loaded.
        /// </summary>
        piket global_Center()
        {

            piket rge = global_Range();
            if (rge != null)
                return new piket(rge.x + (rge.@base.x - rge.x) / 2, rge.y + (rge.@base.y - rge.y) / 2);
            else
                return null;
        }

        private void Draw_Image(Graphics gr, Groupe_Povs[] GPOV)
        {
            // The label text height scales with zoom. Labels are drawn only once P_Size >= 4, that
            // is from km >= 40, and the contour pen doubles in width above that.
            int P_Size = (int)(0.1 * km);


            Pen po = new Pen(Color.Black);
            int S_Size = P_Size > 4 ? 2 : 1;
            Pen poR = new Pen(Color.Red, S_Size);
            int kmPlan_w = planBox.Width;
            int kmPlan_h = planBox.Height;
            // The box is cleared before the null check below, so an empty project shows a white
            // box.
            gr.FillRectangle(Brushes.White, new Rectangle(0, 0, kmPlan_w, kmPlan_h));


            piket Real_Center = global_Center();
            if (Real_Center == null) return;


            // This world point is the one drawn at PntCenter.
            double x0 = Real_Center.x;
            double y0 = Real_Center.y;
            Point vw_size = new Point(kmPlan_w, kmPlan_h);


            for (int k = 0; k < 2; k++)
            {
                foreach (Data_LandXML dt in GPOV[k].Sources)
                {
                    foreach (psm_local_povs p in dt.Povs)
                    {
                        // A surface whose bounding box misses the box is skipped whole. The
                        // triangles of visible surfaces are culled again one by one below.
                        if (InRect(p.Range, vw_size, true, null))
                        {
                            Pen _pen = po;

                            if (p.user_Select) _pen = p.penIclPro;
                            // Active takes precedence over selected, which takes precedence over
                            // the default black pen.
                            if (p.Active) _pen = p.penActive;

                            int PntMouseX = PntCenter.X;
                            int PntMouseY = PntCenter.Y;


                            // The paths are rebuilt on every paint and disposed after drawing, so
                            // p.Path only holds a value during this call.
                            p.Path = null;
                            p.Path_HOR = null;
                            p.Path = new System.Drawing.Drawing2D.GraphicsPath();
                            // The contour path exists only while contours are switched on, and
                            // labels are added to the same path.
                            if (ShowGor.Checked)
                                p.Path_HOR = new System.Drawing.Drawing2D.GraphicsPath();

                            foreach (piket pk in p.trgs)
                            {

                                // World to screen: x grows to the right and y is flipped because
                                // screen Y grows downward. For example, with km = 2, PntCenter =
                                // (400, 270) and a point 10 units east and 5 north of the centre,
                                // the pixel is (420, 260).
                                Point A = new Point((int)(PntMouseX + (pk.x - x0) * km), (int)(PntMouseY - (pk.y - y0) * km));
                                // B and C follow the @base chain of the triangle's first vertex.
                                Point B = new Point((int)(PntMouseX + (pk.@base.x - x0) * km), (int)(PntMouseY - (pk.@base.y - y0) * km));
                                Point C = new Point((int)(PntMouseX + (pk.@base.@base.x - x0) * km), (int)(PntMouseY - (pk.@base.@base.y - y0) * km));

                                Point[] ABC = new Point[] { A, B, C };


                                // Triangles are tested against the box in pixels, so those off
                                // screen are not added to the path.
                                if (InRect(null, vw_size, false, ABC))
                                {
                                    // A triangle that collapses to a single pixel at this zoom is
                                    // skipped, which keeps the paths small when zoomed far out.
                                    if (!MinRange(ABC))
                                    {
                                        p.Path.StartFigure();
                                        p.Path.AddLines(ABC);
                                        p.Path.CloseFigure();
                                        if (ShowGor.Checked)
                                            if (pk.HORIZONTAL != null)
                                            {
                                                if (p.Path_HOR == null)
                                                    p.Path_HOR = new System.Drawing.Drawing2D.GraphicsPath();

                                                foreach (piket d in pk.HORIZONTAL)
                                                {
                                                    Point[] pnt = new Point[]
                                                    {
                                            new Point((int)(PntMouseX + (d.x - x0) * km), (int)(PntMouseY - (d.y - y0) * km)),
                                            new Point((int)(PntMouseX + (d.@base.x - x0) * km), (int)(PntMouseY - (d.@base.y - y0) * km))
                                                    };
                                                    p.Path_HOR.StartFigure();
                                                    p.Path_HOR.AddLines(pnt);
                                                    p.Path_HOR.CloseFigure();

                                                    if (ShowTxt.Checked)
                                                    {
                                                        // The elevation is rounded to two decimals. For
                                                        // example, 123.456 is shown as "123.46".
                                                        double z = Math.Round(d.H1.H, 2);
                                                        // Each label is anchored at the first end of its
                                                        // contour segment.
                                                        Point z_pnt = pnt[0];
                                                        System.Drawing.FontFamily fmFamily = new System.Drawing.FontFamily("ISOCPEUR");
                                                        if (P_Size >= 4)
                                                        {
                                                            p.Path_HOR.StartFigure();
                                                            // The decimal comma is replaced by a point so the
                                                            // labels look the same under any culture.
                                                            p.Path_HOR.AddString(z.ToString().Replace(",", "."), fmFamily, 0, P_Size, z_pnt, StringFormat.GenericDefault);
                                                            p.Path_HOR.CloseFigure();
                                                        }
                                                    }
                                                }
                                            }
                                    }
                                }
                            }
                            if (p.Path != null)
                            {
                                gr.DrawPath(_pen, p.Path);
                                p.Path.Dispose();
                            }
                            if (p.Path_HOR != null)
                            {

                                // Contours and labels share the red pen poR, whatever the
                                // surface's state.
                                gr.DrawPath(poR, p.Path_HOR);
                                p.Path_HOR.Dispose();
                            }

                        }
                    }
                }
            }



        }

        /// <summary>
        /// Bounding rectangle of a point set, which needs at least one point. Example: (10,5),
        /// (3,8) and (7,2) give Rectangle(3, 2, 7, 6).
        /// </summary>
        Rectangle pntsGetRange(Point[] pnts)
        {
            int mnX = pnts[0].X;
            int mnY = pnts[0].Y;
            int mxX = pnts[0].X;
            int mxY = pnts[0].Y;
            int l1 = pnts.Length;

            for (int i = 1; i < l1; i++)
            {
                mnX = Math.Min(mnX, pnts[i].X);
                mnY = Math.Min(mnY, pnts[i].Y);
                mxX = Math.Max(mxX, pnts[i].X);
                mxY = Math.Max(mxY, pnts[i].Y);

            }
            return new Rectangle(mnX, mnY, Math.Abs(mxX - mnX), Math.Abs(mxY - mnY));
        }
        /// <summary>
        /// Reads only the first three points. It is true only when all three fall on the same
        /// pixel, so a triangle that is zero wide but has some height is still drawn.
        /// </summary>
        bool MinRange(Point[] pnts)
        {
            int mxX = Math.Max(pnts[0].X, Math.Max(pnts[1].X, pnts[2].X));
            int mnX = Math.Min(pnts[0].X, Math.Min(pnts[1].X, pnts[2].X));
            int mxY = Math.Max(pnts[0].Y, Math.Max(pnts[1].Y, pnts[2].Y));
            int mnY = Math.Min(pnts[0].Y, Math.Min(pnts[1].Y, pnts[2].Y));
            return (mxX - mnX == 0 && 0 == mxY - mnY);
        }
        piket TransformPixelRange(piket Real_Centr, piket rgn)
        {
            int mnX = (int)(PntCenter.X + (rgn.x - Real_Centr.x) * km);
            int mnY = (int)(PntCenter.Y - (rgn.y - Real_Centr.y) * km);

            int mxX = (int)(PntCenter.X + (rgn.@base.x - Real_Centr.x) * km);
            int mxY = (int)(PntCenter.Y - (rgn.@base.y - Real_Centr.y) * km);
            return new piket(mnX, mnY, null, null, new piket(mxX, mxY, null));

        }

        /// <summary>
        /// Strict test, so a point on any edge counts as outside. Rectangle.Right and Bottom are
        /// X+Width and Y+Height.
        /// </summary>
        bool PtInRect(Rectangle r, Point p)
        {
            return (p.X > r.Left && p.X < r.Right && p.Y > r.Top && p.Y < r.Bottom);
        }

        /// <summary>
        /// In pixel mode, rgn is converted and pnts is ignored. Otherwise, pnts is used and rgn is
        /// ignored.
        /// </summary>
        bool InRect(piket rgn, Point vw_size, bool TransformPixel, Point[] pnts)
        {


            // The window is the box in its own client coordinates.
            Rectangle Window = new Rectangle(new Point(0, 0), new Size(vw_size));
            Rectangle rt;
            if (TransformPixel)
            {
                // The range is converted with the current pan and zoom, so a surface outside the
                // view is skipped before any of its triangles are transformed.
                piket rg = TransformPixelRange(global_Center(), rgn);
                // Because of the Y flip, the screen top comes from the world maximum (@base.y).
                // The width and height are taken as absolute values so the rectangle is never
                // negative.
                rt = new Rectangle((int)rg.x, (int)rg.@base.y, Math.Abs((int)(rg.@base.x - rg.x)), Math.Abs((int)(rg.@base.y - rg.y)));
            }
            else
            {
                rt = pntsGetRange(pnts);
            }

            // The strict-inequality corner tests can miss cases where the edges touch or cross
            // without any corner inside, so IntersectsWith at the end catches the rest.
            if (PtInRect(Window, new Point(rt.Left, rt.Bottom))) return true;
            if (PtInRect(Window, new Point(rt.Left, rt.Top))) return true;
            if (PtInRect(Window, new Point(rt.Right, rt.Top))) return true;
            if (PtInRect(Window, new Point(rt.Right, rt.Bottom))) return true;

            if (PtInRect(rt, new Point(Window.Left, Window.Bottom))) return true;
            if (PtInRect(rt, new Point(Window.Left, Window.Top))) return true;
            if (PtInRect(rt, new Point(Window.Right, Window.Top))) return true;
            if (PtInRect(rt, new Point(Window.Right, Window.Bottom))) return true;
            return (Window.IntersectsWith(rt));
        }

        /// <summary>
        /// Focus is needed so that the box receives the wheel events attached in the constructor.
        /// </summary>
        private void planBox_MouseEnter(object sender, EventArgs e)
        {
            planBox.Focus();
        }

        private void timer1_Tick(object sender, EventArgs e)
        {
            // PntMouse stays null until the first tick, and the view centre is set from the box
            // size here. Every 50 ms tick forces a full repaint.
            if (PntMouse == null)
            {
                int kmPlan_w = planBox.Width;
                int kmPlan_h = planBox.Height;
                PntMouse = new Point(kmPlan_w / 2, kmPlan_h / 2);
                PntCenter = new Point(kmPlan_w / 2, kmPlan_h / 2);
                PntOldCentr = new Point(kmPlan_w / 2, kmPlan_h / 2);
            }
            // Refresh invalidates the box and paints it at once, so toggles and pans show on the
            // next tick.
            planBox.Refresh();
        }

        #region Работа с картинкой мышкой

        private void planBox_MouseDown(object sender, MouseEventArgs e)
        {
            // Left or middle button starts a pan from the current cursor position.
            if (e.Button == System.Windows.Forms.MouseButtons.Left || e.Button == System.Windows.Forms.MouseButtons.Middle)
            {
                CanMovePrObj = true;
                PntGetMouse = e.Location;
            }
            if (e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                // A right click never pans, and it ends any drag that is in progress.
                CanMovePrObj = false;

                // Clearing the selection first raises SelectedIndexChanged, which resets every
                // Active flag before the next surface is picked.
                foreach (ListViewItem l in ListPovs.Items)
                {
                    l.Selected = false;
                }

                if (ListPovs.Items.Count > 0)
                {
                    // A right click cycles the selection to the next surface, wrapping to the
                    // first. The checkbox mirrors that surface's inclusion.
                    IA++;
                    if (IA >= ListPovs.Items.Count) IA = 0;
                    // Selecting the item runs ListPovs_SelectedIndexChanged_1, which sets
                    // SelectCurrent. It has to happen before the checkbox change below, because
                    // Include_CheckedChanged matches on that name.
                    ListPovs.Items[IA].Selected = true;

                    if (ListPovs.Items[IA].Tag is psm_local_povs)
                        Include.Checked = (ListPovs.Items[IA].Tag as psm_local_povs).user_Select;


                }
            }
        }

        /// <summary>
        /// Also runs after a right click, where it just re-stores the current centre.
        /// </summary>
        private void planBox_MouseUp(object sender, MouseEventArgs e)
        {
            CanMovePrObj = false;
            PntOldCentr = PntCenter;
        }

        private void planBox_MouseMove(object sender, MouseEventArgs e)
        {
            // Repeated MouseMove events at the same pixel are ignored.
            if (Math.Abs(OldPntPixel.X - e.Location.X) == 0 && Math.Abs(OldPntPixel.Y - e.Location.Y) == 0) return;

            OldPntPixel = e.Location;
            // Stored on every move, pan or not, so a wheel zoom uses the latest cursor position.
            PntMouse = e.Location;

            if (CanMovePrObj)
            {
                Picture_Sys_Move(e.X, e.Y);
            }
        }

        /// <summary>
        /// Only the sign of delta matters. Each wheel event multiplies or divides km by 2, however
        /// far the wheel turned.
        /// </summary>
        private void image_Scale(int delta)
        {

            int step = 2;
            if (km < 0) km = 2;
            double skale_new = delta < 0 ? (km / step) : km * step;

            // The scale is kept within (0, 4000]. A step past the upper bound is ignored instead
            // of being clamped.
            bool _br = (skale_new > 0 && skale_new <= 4000);
            if (_br)
            {
                // The zoom keeps the point under the cursor fixed. Zooming in by 2 doubles the
                // centre's offset from the cursor, and zooming out halves it. For example, with
                // the centre at 400 and the cursor at 300, zooming in moves the centre to 500 and
                // zooming out moves it to 350.
                Point Offset = new Point(PntCenter.X - PntMouse.Value.X, PntCenter.Y - PntMouse.Value.Y);
                if (delta < 0) PntCenter = new Point(PntCenter.X - Offset.X / step, PntCenter.Y - Offset.Y / step);
                else PntCenter = new Point(PntCenter.X + Offset.X, PntCenter.Y + Offset.Y);
                km = skale_new;
                // Keeping the drag base in step means a pan started after the zoom moves from the
                // zoomed view.
                PntOldCentr = PntCenter;
            }

        }

        private void planBox_MouseWheel(Object sender, MouseEventArgs e)

        {
            image_Scale(e.Delta);
        }

        /// <summary>
        /// Double-click fits every loaded surface into the box. With nothing loaded it does
        /// nothing.
        /// </summary>
        private void planBox_MouseDoubleClick(object sender, MouseEventArgs e)
        {

            piket rge = global_Range();
            if (rge == null) return;
            Image_ToCenter(rge);

        }

        /// <summary>
        /// Example: a drag that started at (100,100) with base centre (400,270), and the cursor now
        /// at (130,90), gives Offset1 (-30,10) and a centre of (430,260).
        /// </summary>
        void Picture_Sys_Move(int CurrX, int CurrY)
        {
            Point Offset1 = new Point(PntGetMouse.X - CurrX, PntGetMouse.Y - CurrY);

            // The pan is measured from where the drag started (PntOldCentr and PntGetMouse), not
            // accumulated step by step. MouseUp stores the result as the new base.
            PntCenter = new Point(PntOldCentr.X - Offset1.X, PntOldCentr.Y - Offset1.Y);
        }

        /// <summary>
        /// SIZE_WIN is the world width and height of the range, and ll_Center is its midpoint.
        /// </summary>
        void Image_ToCenter(piket range)
        {
            //Расчет размеров
            piket SIZE_WIN = new piket(range.@base.x - range.x, range.@base.y - range.y);
            //Расчет локального центра

            piket ll_Center = new piket(range.x + SIZE_WIN.x / 2, range.y + SIZE_WIN.y / 2);

            Size image_wind = planBox.Size;
            // This fits the whole extent into the box. For example, a 797x548 box over a 1000x500
            // world extent gives km = min(0.797, 1.096) = 0.797. An extent of zero width or height
            // divides by zero.
            km = Math.Min(image_wind.Width / SIZE_WIN.x, image_wind.Height / SIZE_WIN.y);
            Picture_Sys_MoveCentrWindow(-ll_Center.x, -ll_Center.y);
        }

        void Picture_Sys_MoveCentrWindow(double cX, double cY)
        {
            // Example: a 797x548 box puts PntCenter at (398, 274), because both halves use integer
            // division.
            Size vw_size = planBox.Size;
            // This moves PntCenter to the middle of the box, and the view draws the global centre
            // there. The arguments are not used.
            Point getOff = new Point(PntCenter.X - vw_size.Width / 2, PntCenter.Y - vw_size.Height / 2);
            PntCenter = new Point(PntCenter.X - getOff.X, PntCenter.Y - getOff.Y);
        }
        #endregion

        /// <summary>
        /// Setting PathRoot.Text raises its TextChanged event, which rebuilds the tree. Picking the
        /// same folder again leaves the text unchanged, so the tree is not rebuilt.
        /// </summary>
        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog dlg = new FolderBrowserDialog();
            dlg.ShowDialog(this);
            // Cancelling leaves SelectedPath empty, and the current root is kept.
            if (dlg.SelectedPath != "")
            {
                PathRoot.Text = dlg.SelectedPath;
            }
        }
        Label label2;
        /// <summary>
        /// Shows the name of the surface last selected in the list. Include_CheckedChanged uses it
        /// as the match key.
        /// </summary>
        Label SelectCurrent;

        private void Include_CheckedChanged(object sender, EventArgs e)
        {
            foreach (ListViewItem l in ListPovs.Items)
            {
                // Matching is by name, so surfaces in the list that share a name all change
                // together.
                if (l.Tag is psm_local_povs && (l.Tag as psm_local_povs).Name == SelectCurrent.Text)
                {
                    // Changing Checked raises listView1_ItemChecked, which updates user_Select and
                    // both counters.
                    l.Checked = (sender as CheckBox).Checked;
                }
            }
        }

        private void ShowTxt_Click(object sender, EventArgs e)
        {
            // The toggle only changes state. Draw_Image reads it on the next repaint.
            ShowTxt.Checked = !ShowTxt.Checked;
        }

        private void ShowGor_Click(object sender, EventArgs e)
        {
            ShowGor.Checked = !ShowGor.Checked;
            // Labels are drawn only inside the contour branch of Draw_Image, so the label button
            // is usable only while contours are on. Its checked state is kept when it is disabled.
            ShowTxt.Enabled = ShowGor.Checked;
        }

        private void PathRoot_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Releases the designer container and then the form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout and event wiring. ShowTxt starts disabled, timer1 ticks every 50 ms, and
        /// the wheel handler is not wired here.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmDiaZem));
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
            this.PathRoot = new System.Windows.Forms.ToolStripTextBox();
            this.ShowGor = new System.Windows.Forms.ToolStripButton();
            this.ShowTxt = new System.Windows.Forms.ToolStripButton();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.pBar = new System.Windows.Forms.ToolStripProgressBar();
            this.toolStripStatusLabel2 = new System.Windows.Forms.ToolStripStatusLabel();
            this.RepGlobal = new System.Windows.Forms.ToolStripStatusLabel();
            this.panel1 = new System.Windows.Forms.Panel();
            this.statusStrip2 = new System.Windows.Forms.StatusStrip();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.Rep_Local = new System.Windows.Forms.ToolStripStatusLabel();
            this.ListPovs = new System.Windows.Forms.ListView();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.TreeFiles = new System.Windows.Forms.TreeView();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel4 = new System.Windows.Forms.Panel();
            this.planBox = new System.Windows.Forms.PictureBox();
            this.panel3 = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.Include = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.SelectCurrent = new System.Windows.Forms.Label();
            this.button2 = new System.Windows.Forms.Button();
            this.button1 = new System.Windows.Forms.Button();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.toolStrip1.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.statusStrip2.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.planBox)).BeginInit();
            this.panel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStrip1
            // 
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButton1,
            this.PathRoot,
            this.ShowGor,
            this.ShowTxt});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(1129, 25);
            this.toolStrip1.TabIndex = 3;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // toolStripButton1
            // 
            this.toolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton1.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton1.Image")));
            this.toolStripButton1.ImageTransparentColor = System.Drawing.Color.White;
            this.toolStripButton1.Name = "toolStripButton1";
            this.toolStripButton1.Size = new System.Drawing.Size(23, 22);
            this.toolStripButton1.Text = "toolStripButton1";
            this.toolStripButton1.Click += new System.EventHandler(this.toolStripButton1_Click);
            // 
            // PathRoot
            // 
            this.PathRoot.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.PathRoot.Margin = new System.Windows.Forms.Padding(0);
            this.PathRoot.Name = "PathRoot";
            this.PathRoot.Size = new System.Drawing.Size(500, 25);
            this.PathRoot.Click += new System.EventHandler(this.PathRoot_Click);
            this.PathRoot.TextChanged += new System.EventHandler(this.toolStripTextBox1_TextChanged);
            // 
            // ShowGor
            // 
            this.ShowGor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.ShowGor.Image = ((System.Drawing.Image)(resources.GetObject("ShowGor.Image")));
            this.ShowGor.ImageTransparentColor = System.Drawing.Color.White;
            this.ShowGor.Name = "ShowGor";
            this.ShowGor.Size = new System.Drawing.Size(23, 22);
            this.ShowGor.Text = "Показать горизонтали";
            this.ShowGor.Click += new System.EventHandler(this.ShowGor_Click);
            // 
            // ShowTxt
            // 
            this.ShowTxt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.ShowTxt.Enabled = false;
            this.ShowTxt.Image = ((System.Drawing.Image)(resources.GetObject("ShowTxt.Image")));
            this.ShowTxt.ImageTransparentColor = System.Drawing.Color.White;
            this.ShowTxt.Name = "ShowTxt";
            this.ShowTxt.Size = new System.Drawing.Size(23, 22);
            this.ShowTxt.ToolTipText = "Показать отметки";
            this.ShowTxt.Click += new System.EventHandler(this.ShowTxt_Click);
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.pBar,
            this.toolStripStatusLabel2,
            this.RepGlobal});
            this.statusStrip1.Location = new System.Drawing.Point(0, 622);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(1129, 22);
            this.statusStrip1.TabIndex = 5;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // pBar
            // 
            this.pBar.Name = "pBar";
            this.pBar.Size = new System.Drawing.Size(300, 16);
            this.pBar.Visible = false;
            // 
            // toolStripStatusLabel2
            // 
            this.toolStripStatusLabel2.AutoSize = false;
            this.toolStripStatusLabel2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(128)))), ((int)(((byte)(0)))));
            this.toolStripStatusLabel2.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.toolStripStatusLabel2.Name = "toolStripStatusLabel2";
            this.toolStripStatusLabel2.Size = new System.Drawing.Size(17, 17);
            this.toolStripStatusLabel2.Text = "V";
            // 
            // RepGlobal
            // 
            this.RepGlobal.Name = "RepGlobal";
            this.RepGlobal.Size = new System.Drawing.Size(37, 17);
            this.RepGlobal.Text = "          ";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.statusStrip2);
            this.panel1.Controls.Add(this.ListPovs);
            this.panel1.Controls.Add(this.splitter2);
            this.panel1.Controls.Add(this.TreeFiles);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel1.Location = new System.Drawing.Point(0, 25);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(326, 597);
            this.panel1.TabIndex = 6;
            // 
            // statusStrip2
            // 
            this.statusStrip2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabel1,
            this.Rep_Local});
            this.statusStrip2.Location = new System.Drawing.Point(0, 575);
            this.statusStrip2.Name = "statusStrip2";
            this.statusStrip2.Size = new System.Drawing.Size(326, 22);
            this.statusStrip2.TabIndex = 8;
            this.statusStrip2.Text = "statusStrip2";
            // 
            // toolStripStatusLabel1
            // 
            this.toolStripStatusLabel1.AutoSize = false;
            this.toolStripStatusLabel1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(128)))), ((int)(((byte)(0)))));
            this.toolStripStatusLabel1.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            this.toolStripStatusLabel1.Size = new System.Drawing.Size(17, 17);
            this.toolStripStatusLabel1.Text = "V";
            // 
            // Rep_Local
            // 
            this.Rep_Local.Name = "Rep_Local";
            this.Rep_Local.Size = new System.Drawing.Size(25, 17);
            this.Rep_Local.Text = "      ";
            // 
            // ListPovs
            // 
            this.ListPovs.CheckBoxes = true;
            this.ListPovs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ListPovs.GridLines = true;
            this.ListPovs.Location = new System.Drawing.Point(0, 264);
            this.ListPovs.Name = "ListPovs";
            this.ListPovs.ShowGroups = false;
            this.ListPovs.Size = new System.Drawing.Size(326, 333);
            this.ListPovs.TabIndex = 7;
            this.ListPovs.UseCompatibleStateImageBehavior = false;
            this.ListPovs.View = System.Windows.Forms.View.List;
            this.ListPovs.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.listView1_ItemChecked);
            this.ListPovs.SelectedIndexChanged += new System.EventHandler(this.ListPovs_SelectedIndexChanged_1);
            // 
            // splitter2
            // 
            this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter2.Location = new System.Drawing.Point(0, 261);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(326, 3);
            this.splitter2.TabIndex = 1;
            this.splitter2.TabStop = false;
            // 
            // TreeFiles
            // 
            this.TreeFiles.Dock = System.Windows.Forms.DockStyle.Top;
            this.TreeFiles.Location = new System.Drawing.Point(0, 0);
            this.TreeFiles.Name = "TreeFiles";
            this.TreeFiles.Size = new System.Drawing.Size(326, 261);
            this.TreeFiles.TabIndex = 0;
            this.TreeFiles.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.TreeFiles_AfterCheck);
            this.TreeFiles.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.TreeFiles_AfterSelect);
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(326, 25);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(6, 597);
            this.splitter1.TabIndex = 7;
            this.splitter1.TabStop = false;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.panel4);
            this.panel2.Controls.Add(this.panel3);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(332, 25);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(797, 597);
            this.panel2.TabIndex = 8;
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.planBox);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel4.Location = new System.Drawing.Point(0, 0);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(797, 548);
            this.panel4.TabIndex = 1;
            // 
            // planBox
            // 
            this.planBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.planBox.Location = new System.Drawing.Point(0, 0);
            this.planBox.Name = "planBox";
            this.planBox.Size = new System.Drawing.Size(797, 548);
            this.planBox.TabIndex = 0;
            this.planBox.TabStop = false;
            this.planBox.Paint += new System.Windows.Forms.PaintEventHandler(this.planBox_Paint);
            this.planBox.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.planBox_MouseDoubleClick);
            this.planBox.MouseDown += new System.Windows.Forms.MouseEventHandler(this.planBox_MouseDown);
            this.planBox.MouseEnter += new System.EventHandler(this.planBox_MouseEnter);
            this.planBox.MouseMove += new System.Windows.Forms.MouseEventHandler(this.planBox_MouseMove);
            this.planBox.MouseUp += new System.Windows.Forms.MouseEventHandler(this.planBox_MouseUp);
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.label1);
            this.panel3.Controls.Add(this.Include);
            this.panel3.Controls.Add(this.label2);
            this.panel3.Controls.Add(this.SelectCurrent);
            this.panel3.Controls.Add(this.button2);
            this.panel3.Controls.Add(this.button1);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel3.Location = new System.Drawing.Point(0, 548);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(797, 49);
            this.panel3.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(128)))), ((int)(((byte)(0)))));
            this.label1.Location = new System.Drawing.Point(33, 7);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(13, 13);
            this.label1.TabIndex = 5;
            this.label1.Text = "   ";
            // 
            // Include
            // 
            this.Include.AutoSize = true;
            this.Include.Location = new System.Drawing.Point(52, 7);
            this.Include.Name = "Include";
            this.Include.Size = new System.Drawing.Size(122, 17);
            this.Include.TabIndex = 4;
            this.Include.Text = "Включить в проект";
            this.Include.UseVisualStyleBackColor = true;
            this.Include.CheckedChanged += new System.EventHandler(this.Include_CheckedChanged);
            // 
            // label2
            // 
            this.label2.BackColor = System.Drawing.Color.Fuchsia;
            this.label2.Location = new System.Drawing.Point(33, 27);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(13, 13);
            this.label2.TabIndex = 3;
            this.label2.Text = "   ";
            // 
            // SelectCurrent
            // 
            this.SelectCurrent.AutoSize = true;
            this.SelectCurrent.Location = new System.Drawing.Point(52, 27);
            this.SelectCurrent.Name = "SelectCurrent";
            this.SelectCurrent.Size = new System.Drawing.Size(16, 13);
            this.SelectCurrent.TabIndex = 2;
            this.SelectCurrent.Text = "   ";
            // 
            // button2
            // 
            this.button2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.button2.Location = new System.Drawing.Point(621, 15);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(79, 21);
            this.button2.TabIndex = 1;
            this.button2.Text = "OK";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Click += new System.EventHandler(this.button2_Click);
            // 
            // button1
            // 
            this.button1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.button1.Location = new System.Drawing.Point(706, 15);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(79, 21);
            this.button1.TabIndex = 0;
            this.button1.Text = "Отмена";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // timer1
            // 
            this.timer1.Interval = 50;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // FrmDiaZem
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1129, 644);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.toolStrip1);
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FrmDiaZem";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Загрузка данных поверхностей для проекта из AutoCAD Civil3D (LandXML)";
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.statusStrip2.ResumeLayout(false);
            this.statusStrip2.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.planBox)).EndInit();
            this.panel3.ResumeLayout(false);
            this.panel3.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
