/*
 * Rows pasted into the text box are read as X and Y pairs and grouped into polylines, which go to
 * acad_Func.add_Ents in one call. A row that parses adds a vertex to the current polyline, and any
 * other row closes it.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using milevo;

namespace ReadXLS
{
    /// <summary>
    /// A network pasted from a spreadsheet: rows of "X Y" vertices, an empty row ending each line of the network, become polylines.
    /// </summary>
    public class FSpb_Convert : Form
    {
        public FSpb_Convert()
        {
            InitializeComponent();
        }

        private void CmdOk_Click(object sender, EventArgs e)
        {
            List<Entity> ents = new List<Entity>();
            Polyline pl = new Polyline();
            foreach (string l in T_data.Lines)
            {
                string[] c = l.Replace('\t', ' ').Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                double x, y;
                // Only the first two fields are read, so rows of the form "X Y H" parse too. The
                // numbers are read with the current culture's decimal separator.
                if (c.Length >= 2 && double.TryParse(c[0], out x) && double.TryParse(c[1], out y))
                {
                    pl.AddVertexAt(pl.NumberOfVertices, new Point2d(x, y), 0, 0, 0);
                    continue;
                }
                // A non-numeric or blank row ends the current polyline. A polyline with a single
                // vertex is not added, and runs of blank rows only start empty polylines that are
                // never added.
                if (pl.NumberOfVertices > 1) ents.Add(pl);
                pl = new Polyline();
            }
            // The last polyline is added here because the text need not end with a separating row.
            if (pl.NumberOfVertices > 1) ents.Add(pl);
            acad_Func.add_Ents(ents);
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
            this.CmdOk.Text = "Импорт";
            this.CmdOk.UseVisualStyleBackColor = true;
            this.CmdOk.Click += new EventHandler(this.CmdOk_Click);
            // 
            // FSpb_Convert
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 321);
            this.Controls.Add(this.CmdOk);
            this.Controls.Add(this.T_data);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "FSpb_Convert";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Импорт сети";
            this.ResumeLayout(false);
        }
    }
}
