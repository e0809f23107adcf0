/*
 * Builds a tree from a list of Shema_VDS objects and, when a node is selected, shows a ShemaInfo
 * or PotokInfo wrapper for it in the property grid. Each schema node holds three kinds of
 * children: its starting sections, one node per junction listing the junction's output and inputs,
 * and a list of all sections. The buttons pass work on to the psm_connamds_F command object.
 * Before calculating, the form can first copy diameter and slope data from each schema's first
 * variant to all of that schema's sections. Closing the window clears psm_vars.fQ.
 */
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Kernel;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace milania
{
    public class FrmQParam : Form
    {
        public FrmQParam()
        {
            InitializeComponent();
            // One command object is created per form, and every button uses it.
            cmdPan = new psm_connamds_F();
        }
        public psm_connamds_F cmdPan;

        private System.ComponentModel.IContainer components;
        internal Panel Panel1;
        internal Button bAdd;
        internal PictureBox PictureBox1;
        private Panel panel2;
        private TreeView Tree;
        private Splitter splitter1;
        private Panel panel3;
        private PropertyGrid propertyGrid1;
        internal Button button3;
        internal Button button1;
        internal Button button4;
        private CheckBox chStDia;

        public void loadTree(List<Shema_VDS> shems)
        {
            // Clearing first means calling loadTree again replaces the tree instead of adding to
            // it.
            Tree.Nodes.Clear();
            int snum = 1;

            foreach (Shema_VDS s in shems)
            {
                TreeNode schema = new TreeNode(GetFirstName(s, snum, "Сброс "));
                // Tree_AfterSelect uses this zero-based int to index ManagerData_VDS.shems. The
                // list passed to loadTree must therefore be in the same order as that collection.
                schema.Tag = snum - 1;
                schema.ForeColor = System.Drawing.Color.Magenta;

                // This grouping node has no Tag, so selecting it leaves the property grid
                // unchanged.
                TreeNode NODE_pots = new TreeNode("Начальные участки");
                NODE_pots.ForeColor = System.Drawing.Color.DarkOrange;
                int num = 1;
                foreach (Potok p in s.variants)
                {
                    TreeNode pot = new TreeNode(GetPotokName(p, num, "Участок "));
                    pot.Tag = p;
                    NODE_pots.Nodes.Add(pot);
                    num++;
                }

                schema.Nodes.Add(NODE_pots);
                Tree.Nodes.Add(schema);


                List<Potok> nodes = s.GetNodes();
                int node_Num = 1;


                foreach (Potok n in nodes)
                {
                    TreeNode xnode = new TreeNode(GetNodeName(n, node_Num));
                    xnode.ForeColor = System.Drawing.Color.DarkGreen;
                    node_Num++;



                    // The output is numbered 1 and the inputs are numbered from 2. For example, a
                    // junction with two unnamed inputs shows "Участок 2" and "Участок 3", because
                    // GetPotokName drops the prefix when it falls back to a number.
                    TreeNode exuot = new TreeNode(GetPotokName(n, 1, "Выход "));
                    exuot.Tag = n;
                    xnode.Nodes.Add(exuot);

                    int num_point = 2;
                    foreach (Potok nn in n.n1.input)
                    {
                        TreeNode inpnts = new TreeNode(GetPotokName(nn, num_point, "Вход "));
                        num_point++;
                        inpnts.Tag = nn;
                        xnode.Nodes.Add(inpnts);
                    }

                    schema.Nodes.Add(xnode);
                }


                // This list uses an empty prefix, so a section with both end names shows just
                // "name1-name2" and its diameter.
                TreeNode exuots = new TreeNode("Все участки");
                int u_num = 1;
                foreach (Potok n in s.pots)
                {
                    TreeNode exuot = new TreeNode(GetPotokName(n, u_num, ""));
                    exuot.Tag = n;
                    exuots.Nodes.Add(exuot);
                    u_num++;
                }

                schema.Nodes.Add(exuots);
                snum++;
            }
        }
        /// <summary>
        /// The name defaults to the prefix plus the running number. If the schema has a remote
        /// section whose left column is visible, that column's number replaces the running number.
        /// </summary>
        public string GetFirstName(Shema_VDS s, int def_Num, string pref)
        {
            string out_name = pref + def_Num.ToString();
            Potok r_pot = s.RemotePotok();
            if (r_pot != null)
            {
                if (r_pot.Mytrb.IsColVis(false))
                { return pref + r_pot.Mytrb.dtColLeft.Col_Number; }
            }

            return out_name;
        }
        /// <summary>
        /// Suppose both end names exist, say K1 and K2, with diameter 200 and prefix "Вход ". The
        /// result is "Вход K1-K2  [ 200 мм ]". If either name is empty, the result is "Участок "
        /// plus the number and the diameter, whatever Pref is.
        /// </summary>
        public string GetPotokName(Potok pot, int def_Num, string Pref)
        {
            string c_name1 = pot.Mytrb.GET_COLODEC_OR_POINT_NAME(false);
            string c_name2 = pot.Mytrb.GET_COLODEC_OR_POINT_NAME(true);
            string dia = "  [ " + pot.Mytrb.GetProjectDia(false) + " мм ]";

            if ((c_name1 != "") && (c_name2 != ""))
            { return Pref + c_name1 + "-" + c_name2 + dia; }

            return "Участок " + def_Num.ToString() + dia;
        }
        /// <summary>
        /// Uses only the first end name. If that name is empty, the junction is named by its
        /// running number.
        /// </summary>
        public string GetNodeName(Potok pot, int def_Num)
        {
            string c_name1 = pot.Mytrb.GET_COLODEC_OR_POINT_NAME(false);
            if (c_name1 != "") { return "Узел " + c_name1; }
            return "Узел " + def_Num.ToString();
        }


        private void Tree_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (Tree.SelectedNode == null) { return; }
            if (Tree.SelectedNode.Tag == null) { return; }
            try
            {
                // Schema nodes carry an int Tag and section nodes carry a Potok. For a Potok, this
                // unboxing throws, and the catch handles the node as a section instead.
                int index = (int)Tree.SelectedNode.Tag;
                propertyGrid1.SelectedObject = new ShemaInfo(ManagerData_VDS.shems[index]);

            }
            catch
            {
                // If the Tag is not a Potok, the as cast gives null, and null is passed to
                // PotokInfo.
                propertyGrid1.SelectedObject = new PotokInfo(Tree.SelectedNode.Tag as Potok);

            }


        }

        private void button1_Click(object sender, EventArgs e)
        {
            cmdPan.COMM_VDS_Q_ML_TO_PLAN();
        }

        private void button4_Click(object sender, EventArgs e)
        {
            // The form is hidden before the command runs.
            Hide();
            cmdPan.COMM_TRS_VDS_SHEMA();
        }

        private void bAdd_Click(object sender, EventArgs e)
        {
            // The checkbox is checked by default, so default diameters are set on every
            // calculation unless the user unchecks it.
            if (chStDia.Checked) { SET_DEF(); }
            cmdPan.COMM_VDS_Q_CALC();
        }

        /// <summary>
        /// For each schema, the data of the first variant is the reference that every section of
        /// that schema is reset to. Afterwards each route's segment data is saved. The code expects
        /// every schema to have at least one variant.
        /// </summary>
        void SET_DEF()
        {
            for (int i = 0; i < ManagerData_VDS.shems.Count; i++)
            {
                Communic ex = ManagerData_VDS.shems[i].variants[0].Mytrb;
                if (ex != null)
                {
                    foreach (Potok P in ManagerData_VDS.shems[i].pots)
                    { P.Mytrb.SetDefaultData_DiaAndUklon(ex); }

                    // GetTrasses returns a set, so a route shared by several sections is saved
                    // once.
                    HashSet<Trassa> tss = ManagerData_VDS.shems[i].GetTrasses();
                    foreach (Trassa ts in tss)
                    {
                        ts.SaveLocal_Data_Segments(false, false, false);
                    }
                }

            }
        }


        private void Button2_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void button3_Click(object sender, EventArgs e)
        {
            cmdPan.COMM_VDS_Q_OUT_TAB();
        }

        private void FrmQParam_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Clears the shared psm_vars.fQ reference when the window closes.
            psm_vars.fQ = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmQParam));
            this.Panel1 = new Panel();
            this.chStDia = new CheckBox();
            this.button4 = new Button();
            this.button3 = new Button();
            this.button1 = new Button();
            this.bAdd = new Button();
            this.PictureBox1 = new PictureBox();
            this.panel2 = new Panel();
            this.Tree = new TreeView();
            this.splitter1 = new Splitter();
            this.panel3 = new Panel();
            this.propertyGrid1 = new PropertyGrid();
            this.Panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit();
            this.panel2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // Panel1
            // 
            this.Panel1.BackColor = System.Drawing.Color.White;
            this.Panel1.BackgroundImageLayout = ImageLayout.Zoom;
            this.Panel1.Controls.Add(this.chStDia);
            this.Panel1.Controls.Add(this.button4);
            this.Panel1.Controls.Add(this.button3);
            this.Panel1.Controls.Add(this.button1);
            this.Panel1.Controls.Add(this.bAdd);
            this.Panel1.Controls.Add(this.PictureBox1);
            this.Panel1.Dock = DockStyle.Bottom;
            this.Panel1.Location = new System.Drawing.Point(0, 324);
            this.Panel1.Name = "Panel1";
            this.Panel1.Size = new System.Drawing.Size(594, 46);
            this.Panel1.TabIndex = 6;
            // 
            // chStDia
            // 
            this.chStDia.AutoSize = true;
            this.chStDia.Checked = true;
            this.chStDia.CheckState = CheckState.Checked;
            this.chStDia.Location = new System.Drawing.Point(12, 15);
            this.chStDia.Name = "chStDia";
            this.chStDia.Size = new System.Drawing.Size(160, 17);
            this.chStDia.TabIndex = 8;
            this.chStDia.Text = "Устан. нач. даим. всем уч.";
            this.chStDia.UseVisualStyleBackColor = true;
            // 
            // button4
            // 
            this.button4.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.button4.DialogResult = DialogResult.OK;
            this.button4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.button4.Location = new System.Drawing.Point(468, 11);
            this.button4.Name = "button4";
            this.button4.Size = new System.Drawing.Size(114, 23);
            this.button4.TabIndex = 7;
            this.button4.Text = "Получить площади";
            this.button4.UseVisualStyleBackColor = true;
            this.button4.Click += new EventHandler(this.button4_Click);
            // 
            // button3
            // 
            this.button3.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.button3.DialogResult = DialogResult.OK;
            this.button3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.button3.Location = new System.Drawing.Point(182, 11);
            this.button3.Name = "button3";
            this.button3.Size = new System.Drawing.Size(99, 23);
            this.button3.TabIndex = 6;
            this.button3.Text = "Таблица отчета";
            this.button3.UseVisualStyleBackColor = true;
            this.button3.Click += new EventHandler(this.button3_Click);
            // 
            // button1
            // 
            this.button1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.button1.DialogResult = DialogResult.OK;
            this.button1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.button1.Location = new System.Drawing.Point(287, 11);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(105, 23);
            this.button1.TabIndex = 5;
            this.button1.Text = "Вывод расходов";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new EventHandler(this.button1_Click);
            // 
            // bAdd
            // 
            this.bAdd.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.bAdd.DialogResult = DialogResult.OK;
            this.bAdd.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.bAdd.Location = new System.Drawing.Point(398, 11);
            this.bAdd.Name = "bAdd";
            this.bAdd.Size = new System.Drawing.Size(64, 23);
            this.bAdd.TabIndex = 2;
            this.bAdd.Text = "Расчет";
            this.bAdd.UseVisualStyleBackColor = true;
            this.bAdd.Click += new EventHandler(this.bAdd_Click);
            // 
            // PictureBox1
            // 
            this.PictureBox1.BackgroundImageLayout = ImageLayout.Stretch;
            this.PictureBox1.Dock = DockStyle.Right;
            this.PictureBox1.Image = milania.Properties.Resources.ST_BAR_RIGHT;
            this.PictureBox1.Location = new System.Drawing.Point(358, 0);
            this.PictureBox1.Margin = new Padding(7);
            this.PictureBox1.Name = "PictureBox1";
            this.PictureBox1.Size = new System.Drawing.Size(236, 46);
            this.PictureBox1.TabIndex = 4;
            this.PictureBox1.TabStop = false;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.Tree);
            this.panel2.Dock = DockStyle.Left;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(292, 324);
            this.panel2.TabIndex = 7;
            // 
            // Tree
            // 
            this.Tree.Dock = DockStyle.Fill;
            this.Tree.Location = new System.Drawing.Point(0, 0);
            this.Tree.Name = "Tree";
            this.Tree.Size = new System.Drawing.Size(292, 324);
            this.Tree.TabIndex = 0;
            this.Tree.AfterSelect += new TreeViewEventHandler(this.Tree_AfterSelect);
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(292, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(6, 324);
            this.splitter1.TabIndex = 8;
            this.splitter1.TabStop = false;
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.propertyGrid1);
            this.panel3.Dock = DockStyle.Fill;
            this.panel3.Location = new System.Drawing.Point(298, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(296, 324);
            this.panel3.TabIndex = 9;
            // 
            // propertyGrid1
            // 
            this.propertyGrid1.Dock = DockStyle.Fill;
            this.propertyGrid1.Location = new System.Drawing.Point(0, 0);
            this.propertyGrid1.Name = "propertyGrid1";
            this.propertyGrid1.Size = new System.Drawing.Size(296, 324);
            this.propertyGrid1.TabIndex = 0;
            // 
            // FrmQParam
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(594, 370);
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.Panel1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FrmQParam";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Расчет схем водостока";
            this.FormClosed += new FormClosedEventHandler(this.FrmQParam_FormClosed);
            this.Panel1.ResumeLayout(false);
            this.Panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit();
            this.panel2.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
