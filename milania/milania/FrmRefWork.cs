/*
 * Every time the form is activated, it rebuilds its list from the block table of the active
 * drawing, showing only the records that come from external references. A read transaction opens
 * the table and each record.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace milania
{
    /// <summary>
    /// The external references of the active drawing, each with its file.
    /// </summary>
    public class FrmRefWork : Form
    {
        public FrmRefWork()
        {
            InitializeComponent();
            Activated += FrmRefWork_Activated;
        }

        private void FrmRefWork_Activated(object sender, EventArgs e)
        {
            // Clearing first means the list follows the drawing that is active at each activation.
            L_refs.Items.Clear();
            var doc = Application.DocumentManager.MdiActiveDocument;
            // With no active drawing, the list stays empty.
            if (doc == null) return;
            using (Transaction tr = doc.Database.TransactionManager.StartTransaction())
            {
                BlockTable bt = (BlockTable)tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead);
                foreach (ObjectId id in bt)
                {
                    BlockTableRecord btr = (BlockTableRecord)tr.GetObject(id, OpenMode.ForRead);
                    // Each entry is the block name and its path, separated by a tab.
                    if (btr.IsFromExternalReference) L_refs.Items.Add(btr.Name + "\t" + btr.PathName);
                }
                // Commit ends the transaction; nothing was opened for write.
                tr.Commit();
            }
        }

        private System.ComponentModel.IContainer components;
        private ListBox L_refs;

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
            this.L_refs = new ListBox();
            this.SuspendLayout();
            // 
            // L_refs
            // 
            this.L_refs.Location = new System.Drawing.Point(12, 12);
            this.L_refs.Name = "L_refs";
            this.L_refs.Size = new System.Drawing.Size(400, 264);
            this.L_refs.TabIndex = 0;
            // 
            // FrmRefWork
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 288);
            this.Controls.Add(this.L_refs);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "FrmRefWork";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Внешние ссылки";
            this.ResumeLayout(false);
        }
    }
}
