/*
 * Lists the network types found among the project routes as check boxes. On the button, the
 * checked types go to COMM_DARW_COL_TABL and the form closes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using obmevel.psm_knl.psm_Kernel;

namespace milania
{
    /// <summary>
    /// Picks the network types whose well data go to the clipboard as a table.
    /// </summary>
    public class FrmListData : Form
    {
        public FrmListData()
        {
            InitializeComponent();
            Trasses trs = psm_Global.psm_Vars.PrTrasses;
            if (trs == null) return;
            // Null routes are skipped, and Contains keeps each type once, in the order it is first
            // met.
            foreach (Trassa t in trs)
                if (t != null && !L_types.Items.Contains(t.TypeComm)) L_types.Items.Add(t.TypeComm);
        }

        private void CmdOk_Click(object sender, EventArgs e)
        {
            List<string> types = new List<string>();
            foreach (object it in L_types.CheckedItems) types.Add(it.ToString());
            // With nothing checked, nothing is sent and the form stays open.
            if (types.Count == 0) return;
            new psm_connamds_F().COMM_DARW_COL_TABL(types.ToArray());
            Close();
        }

        private System.ComponentModel.IContainer components;
        private CheckedListBox L_types;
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
            this.L_types = new CheckedListBox();
            this.CmdOk = new Button();
            this.SuspendLayout();
            // 
            // L_types
            // 
            this.L_types.CheckOnClick = true;
            this.L_types.Location = new System.Drawing.Point(12, 12);
            this.L_types.Name = "L_types";
            this.L_types.Size = new System.Drawing.Size(300, 184);
            this.L_types.TabIndex = 0;
            // 
            // CmdOk
            // 
            this.CmdOk.Location = new System.Drawing.Point(192, 204);
            this.CmdOk.Name = "CmdOk";
            this.CmdOk.Size = new System.Drawing.Size(120, 25);
            this.CmdOk.TabIndex = 1;
            this.CmdOk.Text = "В буфер обмена";
            this.CmdOk.UseVisualStyleBackColor = true;
            this.CmdOk.Click += new EventHandler(this.CmdOk_Click);
            // 
            // FrmListData
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(324, 241);
            this.Controls.Add(this.CmdOk);
            this.Controls.Add(this.L_types);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "FrmListData";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Данные по колодцам";
            this.ResumeLayout(false);
        }
    }
}
