/*
 * Builds a fixed-size dialog centred on screen with a two-line notice and an OK button; pressing
 * Enter or clicking OK closes it with DialogResult.OK.
 */
using System;
using System.Windows.Forms;

namespace milania
{
    /// <summary>
    /// The notice shown when the licence server gives no answer.
    /// </summary>
    public class psmMsg : Form
    {
        public psmMsg()
        {
            // Creates and lays out the label and button; it must run before the form is shown.
            InitializeComponent();
        }

        private System.ComponentModel.IContainer components;
        private Label label1;
        private Button button1;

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
            this.label1 = new Label();
            this.button1 = new Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(12, 12);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(360, 48);
            this.label1.TabIndex = 0;
            this.label1.Text = "Сервер лицензий ПС Профиль не отвечает." + Environment.NewLine + "Проверьте подключение к сети и повторите запуск.";
            // 
            // button1
            // 
            this.button1.DialogResult = DialogResult.OK;
            this.button1.Location = new System.Drawing.Point(282, 66);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(90, 25);
            this.button1.TabIndex = 1;
            this.button1.Text = "OK";
            this.button1.UseVisualStyleBackColor = true;
            // 
            // psmMsg
            // 
            this.AcceptButton = this.button1;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(384, 103);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "psmMsg";
            this.ShowIcon = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "ПС Профиль";
            this.ResumeLayout(false);
        }
    }
}
