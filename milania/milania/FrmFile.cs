/*
 * Takes three lines from the box: the text to find, its replacement and a folder. Each file
 * directly in that folder whose name contains the text is renamed, and the number of renamed files
 * is then shown.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;

namespace milania
{
    /// <summary>
    /// Renames the files of a folder: the text in the first line of the box is replaced with the text in the second in every file name of the folder in the third.
    /// </summary>
    public class FrmFile : Form
    {
        public FrmFile()
        {
            InitializeComponent();
        }

        private void CmdOk_Click(object sender, EventArgs e)
        {
            string[] l = T_data.Lines;
            // Nothing happens with fewer than three lines, an empty search text or a missing
            // folder. An empty second line removes the search text from the names.
            if (l.Length < 3 || l[0] == "" || !Directory.Exists(l[2])) return;
            int n = 0;
            foreach (string f in Directory.GetFiles(l[2]))
            {
                string name = Path.GetFileName(f);
                if (name.IndexOf(l[0]) == -1) continue;
                // Every occurrence is replaced, so with "a" to "b" the name "a_a.log" becomes
                // "b_b.log". If the new name already exists, File.Move throws; renames already
                // made stay, and no count is shown.
                File.Move(f, Path.Combine(l[2], name.Replace(l[0], l[1])));
                n++;
            }
            MessageBox.Show("Переименовано файлов: " + n.ToString());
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
            this.CmdOk.Text = "Переименовать";
            this.CmdOk.UseVisualStyleBackColor = true;
            this.CmdOk.Click += new EventHandler(this.CmdOk_Click);
            // 
            // FrmFile
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 321);
            this.Controls.Add(this.CmdOk);
            this.Controls.Add(this.T_data);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "FrmFile";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Переименование файлов";
            this.ResumeLayout(false);
        }
    }
}
