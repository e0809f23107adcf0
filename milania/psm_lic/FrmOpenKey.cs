/*
 * Shows the machine's request key from GENERATE as three four-character boxes and lets the user
 * copy it to the clipboard. The key is loaded once, in the constructor. The copy button is enabled
 * only while every box holds exactly four characters.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace psm_lic
{
    public class FrmOpenKey : Form
    {
        public FrmOpenKey()
        {
            InitializeComponent();
            LOAD_OPEN_KEY();
        }
        public string OpenKey;

        private System.ComponentModel.IContainer components;
        internal PictureBox PictureBox1;
        internal Panel Panel1;
        internal Button CmdGetLic;
        private TextBox T1;
        private TextBox T2;
        private TextBox T3;
        private Label label1;
        private Label label2;
        private Label label3;
        private Label label4;
        internal Panel Panel2;
        internal Button Button1;
        internal PictureBox PictureBox2;
        private TextBox TXT1;
        private TextBox TXT2;
        private TextBox TXT3;
        private Label label5;
        private Label label6;

        private void LOAD_OPEN_KEY()
        {

            // Presenter inserts dashes after characters 4 and 8, and the Split here undoes them.
            // If the key could not be read, the fallback message is sliced the same way, so the
            // boxes show fragments of it.
            OpenKey = GENERATE.Presenter(GENERATE.GET_OPEN_KEY());

            string[] k = OpenKey.Split('-');

            // The empty catch leaves the boxes at their designer text "0000" when there are fewer
            // than three parts.
            try
            {
                TXT1.Text = k[0];
                TXT2.Text = k[1];
                TXT3.Text = k[2];

            }
            catch { }
        }

        private void Button1_Click(object sender, EventArgs e)
        {
            // The copied text has no dashes. For example, boxes "AB12", "CD34" and "EF56" copy as
            // "AB12CD34EF56".
            OpenKey = TXT1.Text + TXT2.Text + TXT3.Text;
            Clipboard.SetText(OpenKey);
        }

        private void TXT1_TextChanged(object sender, EventArgs e)
        {
            // All three boxes share this handler, so a change in any of them re-checks all three
            // lengths.
            Button1.Enabled = (TXT1.Text.Length == 4) && (TXT2.Text.Length == 4) && (TXT3.Text.Length == 4);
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmOpenKey));
            this.label4 = new Label();
            this.Panel2 = new Panel();
            this.Button1 = new Button();
            this.PictureBox2 = new PictureBox();
            this.TXT1 = new TextBox();
            this.TXT2 = new TextBox();
            this.TXT3 = new TextBox();
            this.label5 = new Label();
            this.label6 = new Label();
            this.Panel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox2)).BeginInit();
            this.SuspendLayout();
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new Point(50, 25);
            this.label4.Name = "label4";
            this.label4.Size = new Size(107, 13);
            this.label4.TabIndex = 0;
            this.label4.Text = "Ваш  ключ  запроса";
            // 
            // Panel2
            // 
            this.Panel2.BackColor = Color.White;
            this.Panel2.Controls.Add(this.Button1);
            this.Panel2.Controls.Add(this.PictureBox2);
            this.Panel2.Dock = DockStyle.Bottom;
            this.Panel2.Location = new Point(0, 87);
            this.Panel2.Name = "Panel2";
            this.Panel2.Size = new Size(348, 51);
            this.Panel2.TabIndex = 2;
            // 
            // Button1
            // 
            this.Button1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.Button1.Location = new Point(130, 16);
            this.Button1.Name = "Button1";
            this.Button1.Size = new Size(206, 23);
            this.Button1.TabIndex = 0;
            this.Button1.Text = "Копировать ключ в буфер";
            this.Button1.UseVisualStyleBackColor = true;
            this.Button1.Click += new EventHandler(this.Button1_Click);
            // 
            // PictureBox2
            // 
            this.PictureBox2.BackgroundImage = milania.Properties.Resources.ST_BAR_RIGHT;
            this.PictureBox2.BackgroundImageLayout = ImageLayout.Stretch;
            this.PictureBox2.Dock = DockStyle.Right;
            this.PictureBox2.Location = new Point(112, 0);
            this.PictureBox2.Margin = new Padding(7);
            this.PictureBox2.Name = "PictureBox2";
            this.PictureBox2.Size = new Size(236, 51);
            this.PictureBox2.TabIndex = 5;
            this.PictureBox2.TabStop = false;
            // 
            // TXT1
            // 
            this.TXT1.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(204)));
            this.TXT1.Location = new Point(53, 50);
            this.TXT1.Name = "TXT1";
            this.TXT1.ReadOnly = true;
            this.TXT1.Size = new Size(63, 21);
            this.TXT1.TabIndex = 3;
            this.TXT1.Text = "0000";
            this.TXT1.TextAlign = HorizontalAlignment.Center;
            this.TXT1.TextChanged += new EventHandler(this.TXT1_TextChanged);
            // 
            // TXT2
            // 
            this.TXT2.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(204)));
            this.TXT2.Location = new Point(143, 50);
            this.TXT2.Name = "TXT2";
            this.TXT2.ReadOnly = true;
            this.TXT2.Size = new Size(63, 21);
            this.TXT2.TabIndex = 4;
            this.TXT2.Text = "0000";
            this.TXT2.TextAlign = HorizontalAlignment.Center;
            this.TXT2.TextChanged += new EventHandler(this.TXT1_TextChanged);
            // 
            // TXT3
            // 
            this.TXT3.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(204)));
            this.TXT3.Location = new Point(233, 50);
            this.TXT3.Name = "TXT3";
            this.TXT3.ReadOnly = true;
            this.TXT3.Size = new Size(63, 21);
            this.TXT3.TabIndex = 6;
            this.TXT3.Text = "0000";
            this.TXT3.TextAlign = HorizontalAlignment.Center;
            this.TXT3.TextChanged += new EventHandler(this.TXT1_TextChanged);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new Point(127, 53);
            this.label5.Name = "label5";
            this.label5.Size = new Size(10, 13);
            this.label5.TabIndex = 7;
            this.label5.Text = "-";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new Point(217, 53);
            this.label6.Name = "label6";
            this.label6.Size = new Size(10, 13);
            this.label6.TabIndex = 8;
            this.label6.Text = "-";
            // 
            // FrmOpenKey
            // 
            this.BackColor = Color.White;
            this.ClientSize = new Size(348, 138);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.TXT3);
            this.Controls.Add(this.TXT2);
            this.Controls.Add(this.TXT1);
            this.Controls.Add(this.Panel2);
            this.Controls.Add(this.label4);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FrmOpenKey";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Активация лицензии";
            this.TopMost = true;
            this.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox2)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
