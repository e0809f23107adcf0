/*
 * A list that fills the form. The form adds no items itself; L_tabs is public so outside code can
 * fill it.
 */
using System;
using System.Windows.Forms;

namespace milania
{
    /// <summary>
    /// The list of the well table headers that the table constructor knows.
    /// </summary>
    public class FrmTabConstr : Form
    {
        public FrmTabConstr()
        {
            InitializeComponent();
        }

        private System.ComponentModel.IContainer components;
        public ListBox L_tabs;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// With Dock set to Fill, the list follows the window size, and this window can be resized.
        /// </summary>
        private void InitializeComponent()
        {
            this.L_tabs = new ListBox();
            this.SuspendLayout();
            // 
            // L_tabs
            // 
            this.L_tabs.Dock = DockStyle.Fill;
            this.L_tabs.Name = "L_tabs";
            this.L_tabs.TabIndex = 0;
            // 
            // FrmTabConstr
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(400, 300);
            this.Controls.Add(this.L_tabs);
            this.Name = "FrmTabConstr";
            this.ShowIcon = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Таблицы колодцев";
            this.ResumeLayout(false);
        }
    }
}
