/*
 * A Windows Forms dialog that applies one set of start parameters to many routes (Trassa) at once,
 * grouped by the value of each route's TypeCommWork. LOAD_TRS builds a two-level tree from the
 * project route list, with a fresh SetInitDataCommunic tagged on each group node, and runs on load
 * and on every filter change. Each check change runs SELECT_NODES and then SELECT_TRASSES, which
 * copy check marks into each route's SelectTree and into each group's Trss list. The grid edits
 * the selected group's parameter object. OK passes each group object to EXECUTE, which writes the
 * values into the routes and their pipes, saves them and closes the form.
 */
namespace milania
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using obmevel.psm_knl.psm_Global;
    using obmevel.psm_knl.psm_Kernel;
    using milevo;

    public class FrmStartData : Form
    {
        /// <summary>
        /// Designer container, released in Dispose.
        /// </summary>
        private IContainer components;
        private Panel panel2;
        private Button button2;
        /// <summary>
        /// OK button; the designer creates it disabled, and only SELECT_NODES changes that.
        /// </summary>
        private Button bOK;
        private Panel panel1;
        private Label SelTrs;
        /// <summary>
        /// Shows the SetInitDataCommunic of the selected group node, so edits here change the
        /// object that EXECUTE later reads.
        /// </summary>
        private PropertyGrid SetParams;
        private Splitter splitter1;
        private Panel panel3;
        private Panel panel5;
        /// <summary>
        /// Two levels: group nodes tagged with SetInitDataCommunic and route nodes tagged with
        /// Trassa; the rest of the form relies on these tag types by level.
        /// </summary>
        private TreeView TrassaTree;
        private Panel panel4;
        private TextBox txtKey;
        private Label labfilter;

        #region Конструктор

        public FrmStartData()
        {
            InitializeComponent();
        }

        #endregion

        #region События

        /// <summary>
        /// Cancel closes the form without applying anything.
        /// </summary>
        private void button2_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Starts with an empty key, so the tree lists every project route.
        /// </summary>
        private void FrmStartData_Load(object sender, EventArgs e)
        {
            LOAD_TRS("");
        }

        /// <summary>
        /// Order matters: SELECT_NODES first cascades a group check to its routes, then
        /// SELECT_TRASSES rebuilds the group lists from the final check marks.
        /// </summary>
        private void TrassaTree_AfterCheck_1(object sender, TreeViewEventArgs e)
        {
            SELECT_NODES(e.Node);
            SELECT_TRASSES(e.Node);
        }

        /// <summary>
        /// Wired to bOK. Every group node is passed on, but EXECUTE touches only the routes in that
        /// group's Trss list, so unchecked groups do nothing.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            foreach (TreeNode Node in TrassaTree.Nodes)
            {
                EXECUTE(Node.Tag as SetInitDataCommunic);
            }
        }

        private void txtKey_TextChanged(object sender, EventArgs e)
        {
            // Every keystroke rebuilds the whole tree.
            var SenderText = (sender as TextBox).Text.Trim();
            // The text is trimmed, so a key of only spaces becomes empty and lists all routes.
            LOAD_TRS(SenderText);
        }

        #endregion

        /// <summary>
        /// Rebuilds the tree from psm_Vars.PrTrasses, keeping only routes whose SolutionName
        /// contains key; server routes are not listed here.
        /// </summary>
        private void LOAD_TRS(string key)
        {
            var Trs_FromGlobal = new List<Trassa>();
            Trs_FromGlobal.AddRange(psm_Vars.PrTrasses.ToList());
            if (key != "")
            {
                // Case-insensitive substring match on SolutionName; an empty key shows all routes.
                Trs_FromGlobal = Trs_FromGlobal.FindAll(x => (x.SolutionName.ToUpper().IndexOf(key.ToUpper()) != -1));
            }

            TrassaTree.Nodes.Clear();
            if (Trs_FromGlobal == null)
            {
                return;
            }

            // The set keeps one entry per distinct TypeCommWork value, so two routes with the same
            // value share one group node.
            var TypesComm = new HashSet<string>();

            foreach (Trassa tr in Trs_FromGlobal)
            {
                TypesComm.Add(tr.TypeCommWork());
            }

            var MyNodes = new List<TreeNode>();
            TreeNode typeNode;
            foreach (string type in TypesComm)
            {
                typeNode = new TreeNode(type);
                // Each reload creates new, empty parameter sets for the groups, so values typed
                // into the grid do not survive a filter change.
                typeNode.Tag = new SetInitDataCommunic(new Communic(), type);
                MyNodes.Add(typeNode);
            }

            #region new code

            TreeNode tn;
            TreeNode newN;
            foreach (Trassa tr in Trs_FromGlobal)
            {
                // Finds the group by comparing node text with the route's TypeCommWork; a route
                // with no matching group is skipped.
                tn = MyNodes.Find(x => x.Text == tr.TypeCommWork());
                if (tn == null)
                {
                    continue;
                }

                newN = new TreeNode();
                newN.Tag = tr;
                newN.Text = tr.SolutionName;
                // Restores the check state kept in SelectTree by SELECT_TRASSES.
                newN.Checked = tr.SelectTree;
                tn.Nodes.Add(newN);
            }

            foreach (TreeNode item in MyNodes)
            {
                TrassaTree.Nodes.Add(item);
            }

            TrassaTree.ExpandAll();
            // Fills each group's Trss list from the restored check marks and refreshes the count
            // label, so the lists match the new tree without a check event.
            SELECT_TRASSES(null);
            #endregion
        }

        /// <summary>
        /// Both lists are filtered on TypeComm, not on TypeCommWork that the tree groups by.
        /// </summary>
        public List<Trassa> CreateGlobalListTrasses(string type)
        {
            var outTrs = new List<Trassa>();

            // Returns local project routes followed by server routes of the given TypeComm.
            var Trs_FromGlobal = psm_Vars.PrTrasses.ToList();
            var Trs_FromGlobal_Server = psm_Vars.SvTrasses.ToList();

            List<Trassa> myTrs_in = Trs_FromGlobal.FindAll(x => x.TypeComm == type);
            List<Trassa> myTrs_in_server = Trs_FromGlobal_Server.FindAll(x => x.TypeComm == type);

            if (myTrs_in != null)
            {
                outTrs.AddRange(myTrs_in);
            }

            if (myTrs_in_server != null)
            {
                outTrs.AddRange(myTrs_in_server);
            }

            return outTrs;
        }

        /// <summary>
        /// Looks for a vertex on another route of the same TypeComm (project and server) that
        /// matches the start of vvod, rounded to 0.1 in X and Y. On a match it snaps vvod's first
        /// vertex there and returns the elevation to take over; it returns -9999 when nothing
        /// matches.
        /// </summary>
        public double find_vvod_in_MyMagistral_in_LEFT(ref Trassa vvod, ref int v, ref int correctPnt)
        {
            List<Trassa> myTrs = CreateGlobalListTrasses(vvod.TypeComm);
            // Routes are tried in list order, project routes before server routes, and the first
            // match ends the search.
            foreach (Trassa tr in myTrs)
            {
                //если трасса не равна текущей и тип коммуникации соответствует переданному типу
                if (tr.AXE != null && tr.TypeComm == vvod.TypeComm)
                {
                    // A route with vvod's AXE ID is vvod itself, its server copy included.
                    if (tr.AXE.ID != vvod.AXE.ID)
                    {
                        piket old_base = null;
                        // P1 is vvod.AXE itself, so its x and y are vvod's start point.
                        vvod.AXE.Reset();
                        piket P1 = vvod.AXE;
                        int i = 0;
                        tr.AXE.Reset();
                        // Walks every vertex of tr; i counts the vertices passed so far.
                        while (tr.AXE.MoveNext())
                        {
                            //получаем координаты, если на слое Осей есть точка с такими данными, то это узлы врезки 
                            if (System.Math.Round(P1.x, 1) == System.Math.Round(tr.AXE.Current.x, 1) && System.Math.Round(P1.y, 1) == System.Math.Round(tr.AXE.Current.y, 1))//это возможно является узлом врезки!
                            {
                                // v counts every match, even when the vertex cannot be moved;
                                // correctPnt counts only successful moves.
                                v = v + 1;
                                // If moving the vertex or reading tr.Trubs[i] throws, the error is
                                // swallowed and the walk goes on with the next vertex, with v
                                // already raised.
                                try
                                {
                                    //здесь нужно подвинуть точку вводной трассы!
                                    if (acad_Func.SetVertex_EntByHandle(vvod.AXE.ID, 0, new Autodesk.AutoCAD.Geometry.Point2d(tr.AXE.Current.x, tr.AXE.Current.y)))
                                    {
                                        vvod.AXE.x = tr.AXE.Current.x;
                                        vvod.AXE.y = tr.AXE.Current.y;
                                        correctPnt = correctPnt + 1;
                                    }


                                    // i counts the vertices already passed, so the elevation comes
                                    // from the pipe that starts at the matched vertex.
                                    return tr.Trubs[i].AXE.H1.H;
                                }
                                catch
                                {
                                }
                            }

                            i++;
                            // Keeps the base of a vertex whose own base has no further base, the
                            // end of the GetBase chain, for the check after the loop.
                            if (tr.AXE.Current.GetBase().GetBase() == null)
                            {
                                old_base = tr.AXE.Current.GetBase();
                            }
                        }

                        // After the loop, the start is also compared with old_base; a match there
                        // takes the base elevation of the last pipe.
                        if (old_base != null && System.Math.Round(P1.x, 1) == System.Math.Round(old_base.x, 1) &&
                            System.Math.Round(P1.y, 1) == System.Math.Round(old_base.y, 1))
                        {
                            v = v + 1;
                            //здесь нужно подвинуть точку вводной трассы!
                            if (acad_Func.SetVertex_EntByHandle(vvod.AXE.ID, 0, new Autodesk.AutoCAD.Geometry.Point2d(tr.AXE.Current.x, tr.AXE.Current.y)))
                            {
                                vvod.AXE.x = tr.AXE.Current.x;
                                vvod.AXE.y = tr.AXE.Current.y;
                                correctPnt = correctPnt + 1;
                            }

                            return tr.Trubs[tr.Trubs.Count - 1].AXE.GetBase().H1.H;
                        }
                    }
                }
            }

            // Reached only when no route of the same TypeComm has a vertex at vvod's start.
            return obmevel.psm_knl.psm_constants.ZErrVAl;
        }

        /// <summary>
        /// Applies one group's parameters to each route in setter.Trss. found, foundShtab and
        /// correctPt add up across all these routes for the summary message.
        /// </summary>
        private void EXECUTE(SetInitDataCommunic setter)
        {
            int found = 0;
            int foundShtab = 0;
            int correctPt = 0;
            for (int i = 0; i < setter.Trss.Count; i++)
            {
                Trassa tr = setter.Trss[i];

                // Runs before any pipe is edited, so the per-pipe settings below work on freshly
                // computed ground data.
                tr.CALC_BLACK_ZEM();

                // Every processed route gets the same Type_Otm value.
                tr.Type_Otm = "верх";


                // Maps the two connection types to the four Zaglushka values: both ends, start
                // only, end only, or none.
                var z1 = setter.TypeConnect1 == "Заглушка";
                var z2 = setter.TypeConnect2 == "Заглушка";

                if (z1 && z2)
                {
                    tr.Zaglushka = "В начале и в конце трассы";
                }
                else
                {
                    if (z1)
                    {
                        tr.Zaglushka = "В начале трассы";
                    }
                    else
                    {
                        if (z2)
                        {
                            tr.Zaglushka = "В конце трассы";
                        }
                        else
                        {
                            tr.Zaglushka = "Нет";
                        }
                    }
                }

                var p1 = setter.TypeConnect1 == "Цокольный ввод";
                var p2 = setter.TypeConnect2 == "Цокольный ввод";

                for (int j = 0; j < tr.Trubs.Count; j++)
                {
                    Communic trub = tr.Trubs[j];
                    // Podsypka, material and diameter are set on every pipe of the route, not only
                    // at its ends.
                    trub.Podsypka = setter.HPesok;

                    // Owner and material are set before EditorCommunic is built from this pipe.
                    trub.MyTrassa = tr;
                    trub.Mater = setter.Mater;

                    // The editor is built from the pipe by reference, so its setters change this
                    // pipe in tr.Trubs.
                    var editor = new EditorCommunic(ref trub);
                    editor.SETTER_DIA(setter.Dia);
                    // A zero depth leaves the pipe as it is; Zal1 applies only to the first pipe
                    // and Zal2 only to the last.
                    if (setter.Zal1 != 0 && j == 0)
                    {
                        editor.SET_ZAL_LEFT(setter.Zal1.ToString());
                    }

                    // On a route with a single pipe, j is both 0 and the last index, so that pipe
                    // gets Zal1 and Zal2.
                    if (setter.Zal2 != 0 && j == tr.Trubs.Count - 1)
                    {
                        editor.SET_ZAL_RIGHT(setter.Zal2.ToString());
                        // The building inlet is added only when Zal2 is not zero and TypeConnect2
                        // selects it.
                        if (p2)
                        {
                            foundShtab++;
                            // Building inlet height is the pipe base elevation plus Zal2 plus 0.5,
                            // e.g. 100.0 + 1.2 + 0.5 = 101.7.
                            var h = trub.AXE.GetBase().H1.H + setter.Zal2 + 0.5;
                            tr.SET_GAZ_VVOD_RIGHT(h, setter.Dia);
                        }
                    }

                    // The branch-start search runs once per route, while handling its first pipe.
                    if (j == 0 && setter.FndConnect1 == "Да")
                    {
                        double h_otm = find_vvod_in_MyMagistral_in_LEFT(ref tr, ref found, ref correctPt);
                        // -9999 is the "not found" value from find_vvod_in_MyMagistral_in_LEFT.
                        if (h_otm != obmevel.psm_knl.psm_constants.ZErrVAl)
                        {
                            // The found elevation becomes the start elevation of the route's first
                            // pipe.
                            tr.Trubs[0].AXE.H1.H = h_otm;
                        }
                        else//точка врезки в основную магистраль не найдена!!!!
                        {
                            // Marks an unmatched branch start with a red circle of radius 0.2 so
                            // it can be found in the drawing.
                            var temp = new Autodesk.AutoCAD.DatabaseServices.Circle(new Autodesk.AutoCAD.Geometry.Point3d(tr.AXE.x, tr.AXE.y, 0), Autodesk.AutoCAD.Geometry.Vector3d.ZAxis, 0.2);
                            temp.ColorIndex = 1;
                            acad_Func.add_Ent(temp);
                        }
                    }

                }

                // Cleared before both saves so they store the route without it.
                tr._INDEX_PIK = "";
                // Main data is saved before the segment data.
                tr.SaveLocal_MainData();
                tr.SaveLocal_Data_Segments(false, false, false);
            }

            // The summary appears only when at least one branch start was found.
            if (found > 0)
            {
                MessageBox.Show(String.Concat("Обработано: ", setter.Trss.Count.ToString(), " трасс.", '\n',
                    "Найдено: ", found.ToString(), " точек врезки в магистраль!", '\n', "Установлено: ",
                    foundShtab.ToString(), " цокольных вводов (заглушек и др.).", '\n',
                    "Подогнано точек вводов в плане: ", correctPt.ToString(), "(из-за неточности в 0,01 ед.)"));
            }

            // Each call ends by closing the form.
            Close();
        }

        /// <summary>
        /// Works on the whole tree; the Node argument is not read, which is why LOAD_TRS can pass
        /// null.
        /// </summary>
        private void SELECT_TRASSES(TreeNode Node)
        {
            int cnt = 0;

            // Every group's list is rebuilt from scratch on each check event, so it always mirrors
            // the tree.
            foreach (TreeNode inner in TrassaTree.Nodes)
            {
                // Relies on LOAD_TRS having tagged every group node with a SetInitDataCommunic.
                var x = inner.Tag as SetInitDataCommunic;
                x.Trss.Clear();
                foreach (TreeNode itm in inner.Nodes)
                {
                    (itm.Tag as Trassa).SelectTree = itm.Checked;
                    if (itm.Checked)
                    {
                        x.Trss.Add(itm.Tag as Trassa);
                    }
                }

                // The label counts checked routes across all groups.
                cnt = cnt + x.Trss.Count;
            }

            SelTrs.Text = "Выбрано: " + cnt.ToString() + " трасс для установки параметров";
        }


        #region Выбор нода

        /// <summary>
        /// Returns at the first checked group or route; false on an empty tree.
        /// </summary>
        private Boolean isAnyCheck()
        {
            foreach (TreeNode inner in TrassaTree.Nodes)
            {
                if (inner.Checked)
                {
                    return true;
                }

                foreach (TreeNode item in inner.Nodes)
                {
                    if (item.Checked)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// В случае выбора ноды
        /// </summary>
        /// <param name="Node">Возращает ноду</param>
        private void SELECT_NODES(TreeNode Node)
        {
            if (Node.Level == 0)
            {
                // Checking a group cascades to its routes; each child change raises AfterCheck
                // again, but at level 1 there is nothing further to cascade.
                foreach (TreeNode tn in Node.Nodes)
                {
                    tn.Checked = Node.Checked;
                }
            }

            // Stores the group name of the changed node in shared state: its own text for a group,
            // its parent's text for a route.
            psm_Vars.ActiveSelType = Node.Level == 0 ? Node.Text : Node.Parent.Text;

            // OK stays disabled until at least one group or route is checked.
            bOK.Enabled = isAnyCheck();
        }

        /// <summary>
        /// Runs on selection, not on check, so the grid follows the highlighted node.
        /// </summary>
        private void TrassaTree_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (e.Node.Level == 0)
            {
                // Only group nodes carry parameters to edit; selecting a route clears the grid.
                SetParams.SelectedObject = e.Node.Tag as SetInitDataCommunic;
            }
            else
            {
                SetParams.SelectedObject = null;
            }
        }

        #endregion

        #region Скрытый код
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components is null when the designer added no components that need it.
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources =
                new System.ComponentModel.ComponentResourceManager(typeof(FrmStartData));
            this.panel2 = new System.Windows.Forms.Panel();
            this.SelTrs = new System.Windows.Forms.Label();
            this.button2 = new System.Windows.Forms.Button();
            this.bOK = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.SetParams = new System.Windows.Forms.PropertyGrid();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.panel3 = new System.Windows.Forms.Panel();
            this.panel5 = new System.Windows.Forms.Panel();
            this.TrassaTree = new System.Windows.Forms.TreeView();
            this.panel4 = new System.Windows.Forms.Panel();
            this.txtKey = new System.Windows.Forms.TextBox();
            this.labfilter = new System.Windows.Forms.Label();
            this.panel2.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panel5.SuspendLayout();
            this.panel4.SuspendLayout();
            this.SuspendLayout();
            //
            // panel2
            //
            this.panel2.Controls.Add(this.SelTrs);
            this.panel2.Controls.Add(this.button2);
            this.panel2.Controls.Add(this.bOK);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel2.Location = new System.Drawing.Point(0, 421);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(552, 50);
            this.panel2.TabIndex = 1;
            //
            // SelTrs
            //
            this.SelTrs.AutoSize = true;
            this.SelTrs.Location = new System.Drawing.Point(12, 20);
            this.SelTrs.Name = "SelTrs";
            this.SelTrs.Size = new System.Drawing.Size(0, 13);
            this.SelTrs.TabIndex = 2;
            //
            // button2
            //
            this.button2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.button2.Location = new System.Drawing.Point(465, 15);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(75, 23);
            this.button2.TabIndex = 1;
            this.button2.Text = "Отменить";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Click += new System.EventHandler(this.button2_Click);
            //
            // bOK
            //
            this.bOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bOK.Enabled = false;
            this.bOK.Location = new System.Drawing.Point(384, 15);
            this.bOK.Name = "bOK";
            this.bOK.Size = new System.Drawing.Size(75, 23);
            this.bOK.TabIndex = 0;
            this.bOK.Text = "Установить";
            this.bOK.UseVisualStyleBackColor = true;
            this.bOK.Click += new System.EventHandler(this.button1_Click);
            //
            // panel1
            //
            this.panel1.Controls.Add(this.SetParams);
            this.panel1.Controls.Add(this.splitter1);
            this.panel1.Controls.Add(this.panel3);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(552, 421);
            this.panel1.TabIndex = 2;
            //
            // SetParams
            //
            this.SetParams.CategoryForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(128)))), ((int)(((byte)(255)))));
            this.SetParams.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SetParams.Location = new System.Drawing.Point(220, 0);
            this.SetParams.Name = "SetParams";
            this.SetParams.Size = new System.Drawing.Size(332, 421);
            this.SetParams.TabIndex = 2;
            //
            // splitter1
            //
            this.splitter1.Location = new System.Drawing.Point(217, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 421);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            //
            // panel3
            //
            this.panel3.Controls.Add(this.panel5);
            this.panel3.Controls.Add(this.panel4);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel3.Location = new System.Drawing.Point(0, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(217, 421);
            this.panel3.TabIndex = 0;
            //
            // panel5
            //
            this.panel5.Controls.Add(this.TrassaTree);
            this.panel5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel5.Location = new System.Drawing.Point(0, 31);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(217, 390);
            this.panel5.TabIndex = 1;
            //
            // TrassaTree
            //
            this.TrassaTree.CheckBoxes = true;
            this.TrassaTree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TrassaTree.Location = new System.Drawing.Point(0, 0);
            this.TrassaTree.Name = "TrassaTree";
            this.TrassaTree.Size = new System.Drawing.Size(217, 390);
            this.TrassaTree.TabIndex = 0;
            this.TrassaTree.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.TrassaTree_AfterCheck_1);
            this.TrassaTree.AfterSelect +=
                new System.Windows.Forms.TreeViewEventHandler(this.TrassaTree_AfterSelect);
            //
            // panel4
            //
            this.panel4.Controls.Add(this.txtKey);
            this.panel4.Controls.Add(this.labfilter);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel4.Location = new System.Drawing.Point(0, 0);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(217, 31);
            this.panel4.TabIndex = 0;
            //
            // txtKey
            //
            this.txtKey.Anchor =
                ((System.Windows.Forms.AnchorStyles)
                    (((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) |
                        System.Windows.Forms.AnchorStyles.Left)
                       | System.Windows.Forms.AnchorStyles.Right))));
            this.txtKey.Location = new System.Drawing.Point(59, 5);
            this.txtKey.Name = "txtKey";
            this.txtKey.Size = new System.Drawing.Size(152, 20);
            this.txtKey.TabIndex = 1;
            this.txtKey.TextChanged += new System.EventHandler(this.txtKey_TextChanged);
            //
            // labfilter
            //
            this.labfilter.AutoSize = true;
            this.labfilter.Location = new System.Drawing.Point(12, 9);
            this.labfilter.Name = "labfilter";
            this.labfilter.Size = new System.Drawing.Size(41, 13);
            this.labfilter.TabIndex = 0;
            this.labfilter.Text = "Найти:";
            //
            // FrmStartData
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(552, 471);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panel2);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FrmStartData";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Установка начальных параметров сетям";
            this.Load += new System.EventHandler(this.FrmStartData_Load);
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.panel5.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            this.panel4.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
