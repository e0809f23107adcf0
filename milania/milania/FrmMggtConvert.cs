/*
 * Pasted survey rows become drawing points, added in one call on the layer given by wsAddPiket.
 * Rows that do not parse are skipped.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using milevo;

namespace milania
{
    /// <summary>
    /// Survey points pasted as "X Y H" rows (geodetic X to the north) become drawing points at (Y, X, H) on the layer of added pickets.
    /// </summary>
    public class FrmMggtConvert : Form
    {
        public FrmMggtConvert()
        {
            InitializeComponent();
        }

        private void CmdOk_Click(object sender, EventArgs e)
        {
            List<Entity> ents = new List<Entity>();
            foreach (string l in T_data.Lines)
            {
                string[] c = l.Replace('\t', ' ').Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                double x, y, h;
                // The last three fields are read, so leading columns such as a point number are
                // ignored. For example, "12 7100.5 3200.2 145.3" gives x = 7100.5, y = 3200.2 and
                // h = 145.3.
                if (c.Length < 3 || !double.TryParse(c[c.Length - 3], out x) || !double.TryParse(c[c.Length - 2], out y)
                    || !double.TryParse(c[c.Length - 1], out h)) continue;
                // X and Y are swapped, so the example point lands at (3200.2, 7100.5, 145.3).
                ents.Add(new DBPoint(new Point3d(y, x, h)));
            }
            // Nothing is added when no row parsed.
            if (ents.Count > 0) acad_Func.add_Ents(ents, psm_Global.psm_Vars.psmSettings.wsAddPiket);
        }

        private System.ComponentModel.IContainer components;
        private TextBox T_data;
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
            this.T_data = new TextBox();
            this.CmdOk = new Button();
            this.SuspendLayout();
            // 
            // T_data
            // 
            this.T_data.Multiline = true;
            this.T_data.ScrollBars = ScrollBars.Both;
            this.T_data.WordWrap = false;
            this.T_data.Location = new System.Drawing.Point(12, 12);
            this.T_data.Name = "T_data";
            this.T_data.Size = new System.Drawing.Size(400, 264);
            this.T_data.TabIndex = 0;
            // 
            // CmdOk
            // 
            this.CmdOk.Location = new System.Drawing.Point(292, 284);
            this.CmdOk.Name = "CmdOk";
            this.CmdOk.Size = new System.Drawing.Size(120, 25);
            this.CmdOk.TabIndex = 1;
            this.CmdOk.Text = "В чертеж";
            this.CmdOk.UseVisualStyleBackColor = true;
            this.CmdOk.Click += new EventHandler(this.CmdOk_Click);
            // 
            // FrmMggtConvert
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 321);
            this.Controls.Add(this.CmdOk);
            this.Controls.Add(this.T_data);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "FrmMggtConvert";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Точки съемки МГГТ";
            this.ResumeLayout(false);
        }
    }
}
