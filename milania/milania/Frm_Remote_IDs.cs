/*
 * Fills the list once, when the form is built, with one tab-separated row per surveyed route: its
 * SolutionName and the ID of its AXE.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using obmevel.psm_knl.psm_Kernel;

namespace milania
{
    /// <summary>
    /// The surveyed routes with the handles of their axes.
    /// </summary>
    public class Frm_Remote_IDs : Form
    {
        public Frm_Remote_IDs()
        {
            InitializeComponent();
            foreach (Trassa t in psm_Global.psm_Vars.SvTrasses)
                L_ids.Items.Add(t.SolutionName + "\t" + t.AXE.ID);
        }

        private System.ComponentModel.IContainer components;
        private ListBox L_ids;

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
            this.L_ids = new ListBox();
            this.SuspendLayout();
            // 
            // L_ids
            // 
            this.L_ids.Location = new System.Drawing.Point(12, 12);
            this.L_ids.Name = "L_ids";
            this.L_ids.Size = new System.Drawing.Size(400, 264);
            this.L_ids.TabIndex = 0;
            // 
            // Frm_Remote_IDs
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 288);
            this.Controls.Add(this.L_ids);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "Frm_Remote_IDs";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Существующие трассы";
            this.ResumeLayout(false);
        }
    }
}
