/*
 * Fills the list once, when the form is built, from the project routes. Each entry is the route's
 * SolutionName, TypeComm and Trubs count, separated by tabs.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using obmevel.psm_knl.psm_Kernel;

namespace milania
{
    /// <summary>
    /// The project routes: name, network type and number of pipes of each.
    /// </summary>
    public class FrmSummTrs : Form
    {
        public FrmSummTrs()
        {
            InitializeComponent();
            Trasses trs = psm_Global.psm_Vars.PrTrasses;
            // With no route collection, the list stays empty.
            if (trs == null) return;
            foreach (Trassa t in trs)
                L_trs.Items.Add(t.SolutionName + "\t" + t.TypeComm + "\t" + t.Trubs.Count.ToString());
        }

        private System.ComponentModel.IContainer components;
        private ListBox L_trs;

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
            this.L_trs = new ListBox();
            this.SuspendLayout();
            // 
            // L_trs
            // 
            this.L_trs.Location = new System.Drawing.Point(12, 12);
            this.L_trs.Name = "L_trs";
            this.L_trs.Size = new System.Drawing.Size(400, 264);
            this.L_trs.TabIndex = 0;
            // 
            // FrmSummTrs
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 288);
            this.Controls.Add(this.L_trs);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "FrmSummTrs";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Трассы проекта";
            this.ResumeLayout(false);
        }
    }
}
