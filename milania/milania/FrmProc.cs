/*
 * Shows an always-on-top progress window with a cancel button. Pressing cancel sets the public Ext
 * flag and hides the form, and the caller reads Ext and drives ProgBar.
 */
using System;
using System.Windows.Forms;


namespace milania
{
    public class FrmProc : Form
    {
        public FrmProc()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Starts false and becomes true only in button1_Click. Nothing in this form sets it back
        /// to false.
        /// </summary>
        public bool Ext;

        private System.ComponentModel.IContainer components;
        public ProgressBar ProgBar;
        public Label label1;
        public Button button1;

        private void button1_Click(object sender, EventArgs e)
        {
            Ext = true;
            Hide();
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
            this.ProgBar = new ProgressBar();
            this.label1 = new Label();
            this.button1 = new Button();
            this.SuspendLayout();
            // 
            // ProgBar
            // 
            this.ProgBar.Location = new System.Drawing.Point(12, 34);
            this.ProgBar.Name = "ProgBar";
            this.ProgBar.Size = new System.Drawing.Size(442, 10);
            this.ProgBar.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 9);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(218, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Подождите, пока выполняется процесс...";
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(364, 50);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(90, 25);
            this.button1.TabIndex = 2;
            this.button1.Text = "Отмена";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new EventHandler(this.button1_Click);
            // 
            // FrmProc
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(466, 87);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.ProgBar);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "FrmProc";
            this.ShowIcon = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "ПС Профиль";
            this.TopMost = true;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
