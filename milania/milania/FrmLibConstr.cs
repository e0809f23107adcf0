/*
 * Shows a list of well constructions and applies the selected one on the button. A form built with
 * solutions lists those. A form built empty lists, on Load, every library solution whose group is
 * usable for NetType. On the button, the selected solution is copied into data when data is set;
 * otherwise it is added to the library group whose GName equals NetType, and the database is
 * saved. List positions and sols indices match because both are filled together, in the same
 * order.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using obmevel.psm_knl.psm_Kernel;

namespace milania
{
    /// <summary>
    /// The library of well constructions for the network type NetType. Made with solutions, it
    /// offers them for saving into the library; made empty, it lists the library's solutions for
    /// the type and puts the chosen one into the well data.
    /// </summary>
    public class FrmLibConstr : Form
    {
        public string NetType = "";
        public DataColdec data;
        List<List<Colodec_Izdelie>> sols;

        public FrmLibConstr()
        {
            InitializeComponent();
        }

        public FrmLibConstr(string text, List<List<Colodec_Izdelie>> solutions, List<string> names) : this()
        {
            Text = text;
            sols = solutions;
            L_sol.Items.AddRange(names.ToArray());
            CmdOk.Text = "В библиотеку";
        }

        private void FrmLibConstr_Load(object sender, EventArgs e)
        {
            // Solutions passed to the constructor replace the library lookup.
            if (sols != null) return;
            sols = new List<List<Colodec_Izdelie>>();
            // If the library cannot be opened, the list stays empty and the button returns at
            // once.
            if (!psm_db_Manager.open()) return;
            foreach (psm_SolGroupe g in Global.PS_DB_CS.Groups)
            {
                // Groups without a network name or without solutions are skipped.
                if (g.NetWorkName == null || g.solutions == null || !g.isUsedForSolution(NetType)) continue;
                foreach (Psm_User_Contructor s in g.solutions)
                {
                    sols.Add(s.maters);
                    L_sol.Items.Add(s.SName);
                }
            }
        }

        private void CmdOk_Click(object sender, EventArgs e)
        {
            int i = L_sol.SelectedIndex;
            if (i < 0) return;
            // data gets a new list, so later edits to data.Materials leave sols unchanged. The
            // items themselves are shared between the two lists.
            if (data != null)
                data.Materials = new List<Colodec_Izdelie>(sols[i]);
            else
            {
                if (Global.PS_DB_CS == null) psm_db_Manager.open();
                // Saving looks up the group by GName equal to NetType, whereas Load picks groups
                // by isUsedForSolution.
                psm_SolGroupe g = Global.PS_DB_CS.Groups.Find(x => x.GName == NetType);
                if (g == null)
                {
                    g = new psm_SolGroupe(NetType, NetType);
                    Global.PS_DB_CS.Groups.Add(g);
                }
                if (g.solutions == null) g.solutions = new List<Psm_User_Contructor>();
                g.Add(new Psm_User_Contructor(L_sol.Items[i].ToString(), sols[i]));
                psm_db_Manager.save();
            }
            // Setting DialogResult closes a modal form with OK. With no selection the form stays
            // open.
            DialogResult = DialogResult.OK;
        }

        private System.ComponentModel.IContainer components;
        private ListBox L_sol;
        private Button CmdOk;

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
            this.L_sol = new ListBox();
            this.CmdOk = new Button();
            this.SuspendLayout();
            // 
            // L_sol
            // 
            this.L_sol.Location = new System.Drawing.Point(12, 12);
            this.L_sol.Name = "L_sol";
            this.L_sol.Size = new System.Drawing.Size(300, 264);
            this.L_sol.TabIndex = 0;
            // 
            // CmdOk
            // 
            this.CmdOk.Location = new System.Drawing.Point(192, 284);
            this.CmdOk.Name = "CmdOk";
            this.CmdOk.Size = new System.Drawing.Size(120, 25);
            this.CmdOk.TabIndex = 1;
            this.CmdOk.Text = "Применить";
            this.CmdOk.UseVisualStyleBackColor = true;
            this.CmdOk.Click += new EventHandler(this.CmdOk_Click);
            // 
            // FrmLibConstr
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(324, 321);
            this.Controls.Add(this.CmdOk);
            this.Controls.Add(this.L_sol);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "FrmLibConstr";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Библиотека конструкций колодцев";
            this.Load += new EventHandler(this.FrmLibConstr_Load);
            this.ResumeLayout(false);
        }
    }
}
