using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using obmevel.psm_knl.psm_Global;

namespace syderia
{
    /// <summary>
    /// Конструктор поперечного сечения бурового канала ГНБ (редактор свойства трассы GNB_SecData).
    /// Выбор сечения (gnbSec) вызывает GENER_OK: девять значений уходят в psm_Vars.GnbDataSec.
    /// </summary>
    public partial class FrmSec : Window
    {
        public gnbSec ActiveSec; //Выбранное сечение
        private List<gnbSec> secs = new List<gnbSec>();
        // Диаметр пучка / диаметр трубы для 1..8 труб: 2*defCoef из gnbSec.AddPipe (1 труба - 1)
        private static readonly double[] PackCoef = { 1, 2, 2.154, 2.414, 3.012, 3.012, 3.012, 3.306 };

        public FrmSec()
        {
            InitializeComponent();
            for (int i = 1; i <= 8; i++)
            {
                gnbSec s = new gnbSec();
                s.AddPipe(i, this, false);
                secs.Add(s);
                pnlSec.Children.Add(s);
            }
        }

        /// <summary>
        /// Списки материалов трубы и футляра
        /// </summary>
        public void initData(List<string> trbMaters, List<string> futMaters)
        {
            cmbTrbMater.ItemsSource = trbMaters;
            cmbFutMater.ItemsSource = futMaters;
            if (trbMaters.Count > 0) cmbTrbMater.SelectedIndex = 0;
            // Материал футляра - первый "для футляра", иначе первый в списке
            int iFut = futMaters.FindIndex(m => m.Contains("футляр"));
            if (futMaters.Count > 0) cmbFutMater.SelectedIndex = Math.Max(iFut, 0);
        }

        private void chkFut_Click(object sender, RoutedEventArgs e)
        {
            foreach (gnbSec s in secs) s.AddPipe(s.tCount, this, chkFut.IsChecked == true);
        }

        private static double ToNum(string s)
        {
            double d;
            double.TryParse(s.Trim().Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, out d);
            return d;
        }

        /// <summary>
        /// Расчет по выбранному сечению: кол-во труб, диаметр пучка, диаметр футляра, общий диаметр сети (наибольший из пучка и футляра),
        /// материал трубы, диаметр трубы, материал футляра, стенка трубы, стенка футляра
        /// </summary>
        public void GENER_OK()
        {
            int cnt = ActiveSec.tCount;
            double dTrb = ToNum(txtTrbDia.Text);
            int dPack = (int)Math.Round(dTrb * PackCoef[cnt - 1]);
            bool isFut = chkFut.IsChecked == true;
            int dFut = isFut ? (int)Math.Round(ToNum(txtFutDia.Text)) : 0;
            int dGlobal = Math.Max(dPack, dFut);
            string stTrb = txtTrbSt.Text.Trim();
            string stFut = isFut ? txtFutSt.Text.Trim() : "";
            psm_Vars.GnbDataSec = new List<string> {
                cnt.ToString(), dPack.ToString(), dFut.ToString(), dGlobal.ToString(),
                cmbTrbMater.Text, ((int)Math.Round(dTrb)).ToString(), isFut ? cmbFutMater.Text : "",
                stTrb == "" ? "0" : stTrb, stFut == "" ? "0" : stFut };
            Close();
        }
    }
}
