/*
 * Draws a cross-section of a bundle of pipes inside a grid and lets the user pick this control as
 * the active one on its owning form. AddPipe clears the grid and rebuilds it from the pipe count.
 * It lays out pipe circles evenly around a ring, adds a central pipe for some counts, and adds a
 * green contour when isFut is set plus a dashed red outer circle. Choosing the control stores it
 * as the form's ActiveSec, calls the form's GENER_OK and recolors the control. AddPipe has to run
 * first, because it sets frm, which the selection path uses.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Shapes;

namespace syderia
{
    /// <summary>
    /// Interaction logic for gnbSec.xaml
    /// </summary>
    public partial class gnbSec : UserControl
    {
        public int tCount; //Кол-во труб
        public FrmSec frm; //Главная форма

        public gnbSec()
        {
            InitializeComponent();
        }

        //Добавляет трубы на окно
        /// <summary>
        /// Добавляет трубы на окно
        /// </summary>
        /// <param name="cnt">кол-во труб</param>
        /// <param name="f">ссылка на форму</param>
        /// <param name="isFut">будущее</param>
        public void AddPipe(int cnt, FrmSec f, bool isFut)
        {
            // Clearing first lets AddPipe be called again without old shapes piling up.
            Gcont.Children.Clear();
            this.InvalidateVisual();
            Ellipse e = new Ellipse();
            e.Stroke = System.Windows.Media.Brushes.Blue;
            e.StrokeThickness = 1;
            e.StrokeDashArray.Add(12);
            e.StrokeDashArray.Add(6);
            // The negative margin makes this dashed blue frame reach 5 units past the grid on
            // every side.
            e.Margin = new Thickness(-5, -5, -5, -5);
            e.VerticalAlignment = VerticalAlignment.Stretch;
            e.HorizontalAlignment = HorizontalAlignment.Stretch;
            Gcont.Children.Add(e);
            tCount = cnt;
            frm = f;
            // The label is built from the count as passed in, before the decrements below change
            // it.
            txt.Text = cnt.ToString() + " труб" + (cnt < 5 ? "ы" : "");
            if (cnt == 1) txt.Text = cnt.ToString() + " труба";

            double startG = 0; 
            double defCoef = 1; //относительный размер ребра трубы
            double defCoef2 = 1; //относительный размер ребра трубы
            bool isCT = false; //центральная труба
            if (cnt == 1) {startG = 54; defCoef = 1; defCoef2 = 1; isCT = true; }
            if (cnt == 3) { startG = 30; defCoef = 1.077; defCoef2 = 1.072; }
            if (cnt == 4) { startG = 45; defCoef = 1.207; defCoef2 = 1.172; }
            if (cnt == 5) {startG = 54; defCoef = 1.506; defCoef2 = 1.333; }
            // For 6, 7 and 8 pipes, one pipe goes in the centre and the rest go around the ring,
            // so cnt is reduced by one. Counts with no branch, such as 2, keep a start angle of 0
            // and ratios of 1.
            if (cnt == 6) { startG = 54; defCoef = 1.506; defCoef2 = 1.333; cnt--; isCT = true; }
            if (cnt == 7) { startG = 54; defCoef = 1.506; defCoef2 = 1.333; cnt--; isCT = true; }
            if (cnt == 8) { startG = 13; defCoef = 1.653; defCoef2 = 1.333; cnt--; isCT = true; }

            // 360 / cnt is integer division, done before the value becomes a double, and cnt 0
            // throws DivideByZeroException. For 8 pipes, cnt is 7 and Step is 51, so the ring
            // angles are 13, 64, up to 319, which gives 7 pipes. For 5 pipes, Step is 72 from 54,
            // which gives 5.
            double Step = 360 / cnt; //Шаг круга(если кол-во не 360)
            double bigR = this.Width * 0.8 / 2; //Радиус внешней оболочки
            double bigR1 = bigR;
            // With isFut set, the bundle shrinks to 80 percent, while bigR1 keeps the full radius
            // for the green contour.
            if (isFut && cnt>1) bigR *= 0.8;
            // R0 is the distance used to offset each ring pipe, and R is the pipe diameter; both
            // scale with bigR through the per-count ratios.
            double R0 = bigR * defCoef2; //Отступ от центра
            double R = bigR / defCoef; //Радиус трубы(ребра)
            Ellipse e2;
            //Создаем центральную трубу
            if (isCT)
            {
                e2 = new Ellipse();
                if (cnt==1 && isFut)
                {
                    // A single pipe fills 80 percent of the width, and only 64 percent when isFut
                    // is set.
                    R = this.Width * 0.8 * 0.8;
                    R = this.Width * 0.8 * 0.8;
                }
                else if (cnt == 1)
                {
                    R = this.Width * 0.8;
                    R = this.Width * 0.8;
                }
                e2.Width = R;
                e2.Height = R;
                e2.StrokeThickness = 1.5;
                e2.Stroke = System.Windows.Media.Brushes.Black;
                Gcont.Children.Add(e2);
            }

            //Создаем трубы по кругу циклом
            if (cnt>1)
            {
                for (double i = startG; i < 360; i += Step)
                {
                    double y = i * 2 * Math.PI / (360);
                    double x1 = R0 * Math.Cos(y);
                    double y1 = R0 * Math.Sin(y);
                    Point p = new Point(x1, y1);
                    e2 = new Ellipse();
                    e2.Width = R;
                    e2.Height = R;
                    // A pipe is placed by offsetting its top-left margin by the point at that
                    // angle on a circle of radius R0.
                    e2.Margin = new Thickness(p.X, p.Y,0, 0);
                    e2.StrokeThickness = 1.5;
                    e2.Stroke = System.Windows.Media.Brushes.Black;
                    Gcont.Children.Add(e2);
                }
            }
            //Контур будущего

            if (isFut)
            {
                e2 = new Ellipse();
                e2.Width = 2 * bigR1;
                e2.Height = 2 * bigR1;
                e2.StrokeThickness = 1.5;
                e2.Stroke = System.Windows.Media.Brushes.Green;
                Gcont.Children.Add(e2);
            }
            //Внешний круг
            e2 = new Ellipse();
            // With one pipe, the red circle is drawn at that pipe's own diameter. Here cnt has
            // already been decremented, so 6 to 8 pipes take the else branch.
            if (cnt == 1)
            {
                e2.Width = R;
                e2.Height = R;
            }
            else
            {
                e2.Width = 2 * bigR;
                e2.Height = 2 * bigR;
            }
            e2.StrokeThickness = 1;
            e2.Stroke = System.Windows.Media.Brushes.Red;
            e2.StrokeDashArray.Add(12);
            e2.StrokeDashArray.Add(6);
            Gcont.Children.Add(e2);
        }

        public void SelectColor() {
            this.Background = System.Windows.Media.Brushes.BlueViolet;
            // The grid and the control both get the background, so the selection colour shows over
            // the whole area.
            grdtrb.Background = System.Windows.Media.Brushes.BlueViolet;
            this.txt.Foreground = System.Windows.Media.Brushes.White;
        }

        public void SELECT() {
            // Relies on frm having been set by AddPipe.
            frm.GENER_OK();
            SelectColor();
        }

        private void BtnSel_Click(object sender, RoutedEventArgs e)
        {
            // The form is told which section is active before selection runs.
            frm.ActiveSec = this;
            SELECT();
        }
    }
}
