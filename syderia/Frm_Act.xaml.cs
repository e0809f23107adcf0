/*
 * Shows a digit-picking puzzle on a grid of nine buttons and reports whether the user's selection
 * is correct. Each button gets a bitmap of two or three random digits, and the digits drawn are
 * kept as a string list in the button's Tag. A question digit is then chosen that appears on at
 * least two buttons, and the count of buttons holding it is stored. Clicking a button toggles a
 * thick border that marks it as selected, and each click re-checks the selection. Images must be
 * generated before the question or any check runs, because every check reads Tag.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace syderia
{
    /// <summary>
    /// Interaction logic for capcha.xaml
    /// </summary>
    public partial class Frm_Act : Window
    {
        /// <summary>
        /// Kept in a fixed order, so every loop visits the grid the same way.
        /// </summary>
        private Button[] btns;
        private int QNum;
        private int ControlCount;
        private Random rnd = new Random();
        /// <summary>
        /// A border of 4 marks a button as selected and 1 marks it as unselected; selection is read
        /// back by comparing BorderThickness with T4.
        /// </summary>
        private Thickness T4 = new Thickness(4);
        private Thickness T1 = new Thickness(1);

        public Frm_Act()
        {
            InitializeComponent();
            btns = new Button[] { im11, im12, im13, im21, im22, im23, im31, im32, im33 };
            for (int i = 0; i < btns.Length; i++)
            {
                btns[i].Foreground = new SolidColorBrush(Colors.Blue);
                btns[i].AddHandler(Button.ClickEvent, new RoutedEventHandler(Q_Click), true);
            }
        }

        private void Window_Loaded_1(object sender, RoutedEventArgs e)
        {
            // Runs on Loaded rather than in the constructor because drawing uses each button's
            // ActualWidth and ActualHeight, which stay zero until layout has run.
            GenerImges();
        }

        private void GenerImges()
        {
            for (int i = 0; i < btns.Length; i++)
            {
                GenerImageForBtn(ref btns[i]);
                // Resets every border to unselected, so a new puzzle starts with nothing chosen.
                btns[i].Foreground = new SolidColorBrush(Colors.Blue);
                btns[i].BorderThickness = T1;
            }
            GenerQ();
        }
        private void GenerQ() {
            // Next(90) gives 0 to 89 and integer division by 10 maps that to 0 to 8, so this first
            // guess is never 9.
            int r = rnd.Next(90) / 10;
            QNum = GenN(r);
            txtQ.Text = "Укажите изображения, которые содержат цифру " + QNum.ToString() + "?";
            // Cached so that later clicks compare against a fixed answer without recounting.
            ControlCount = GetControlCount();
        }

        //Верное значение
        private int GetControlCount() {
            int Count = 0;
            for (int j = 0; j < btns.Length; j++)
            {
                if (isValid(btns[j], QNum)) Count++;
            }
            return Count;
        }

        private int GetSelectBtnQ()
        {
            int Count = 0;
            for (int j = 0; j < btns.Length; j++)
            {
                // Counts only selected buttons that contain the question digit.
                if (btns[j].BorderThickness.Equals(T4)) 
                {
                    if (isValid(btns[j], QNum)) Count++;
                } 
            }
            return Count;
        }

        private int GetSelectBtnQ_not() {
            int Count = 0;
            for (int j = 0; j < btns.Length; j++)
            {
                if (btns[j].BorderThickness.Equals(T4))
                {
                    // Counts selected buttons that do not contain the question digit; any nonzero
                    // result means a wrong pick.
                    if (!isValid(btns[j], QNum)) Count++;
                }
            }
            return Count;
        }


        //2-6 по-хорошему по одному должно быть
        private int GenN(int Fnd)
        {
            // k is 2 to 6, and the digit is accepted once at least k buttons contain it. For
            // example, with k = 3 and the digit 5 drawn on the first, fourth and seventh buttons,
            // the loop stops at the seventh and returns 5. If too few buttons hold it, the method
            // recurses with a fresh random digit.
            int k = 2 + rnd.Next(5);
            int Cnt = 0;
            bool isExit = false;
            for (int i = 0; i < btns.Length; i++)
            {
                if (isValid(btns[i], Fnd)) Cnt++;
                if (Cnt == k)
                {
                    isExit = true;
                    break;
                }
            }
            if (isExit) return Fnd; else return GenN(rnd.Next(90) / 10);
        }



        private void GenerImageForBtn(ref Button b)
        {
            List<string> l = new List<string>();
            b.Content = GenerNum(new Point(b.ActualWidth, b.ActualHeight), ref l);
            // isValid reads this list later, so Tag must be filled before GenerQ runs.
            b.Tag = l;
            return;
        }


        private Image GenerNum(Point range, ref List<string> vals)
        {
            Image res = new Image();
            DrawingVisual drawingVisual1 = new DrawingVisual();
            DrawingContext dc = drawingVisual1.RenderOpen();
            // Two or three digits per image; a digit can repeat, and that does not change the
            // result of isValid.
            int count = 2 + RndInt(2);
            for (int i = 0; i < count; i++)
            {
                // Font size is 30 to 49.
                int myFontSize = 30 + RndInt(20);
                string chr = RndChr();
                FormattedText ftext = new FormattedText(chr,
                    System.Globalization.CultureInfo.GetCultureInfo("en-us"),
                    FlowDirection.LeftToRight,
                    new Typeface(this.FontFamily, FontStyles.Normal, FontWeights.Normal, new FontStretch()),
                    myFontSize,
                    RndColor());
                // X is drawn from below width minus twice the font size, and Y from below height
                // minus the font size. Random.Next throws on a negative bound, so a button must be
                // wider than about 98 and taller than 49 for every size to work.
                dc.DrawText(ftext, new Point(rnd.Next(((int)range.X) - myFontSize * 2), rnd.Next(((int)range.Y) - myFontSize)));
                vals.Add(chr);
            }

            dc.Close();

            // The bitmap matches the button's pixel size, and the visual is rendered into it after
            // the context is closed.
            RenderTargetBitmap bitmap = new RenderTargetBitmap(
                (int)range.X, (int)range.Y,
                120, 96,
                PixelFormats.Pbgra32);
            bitmap.Render(drawingVisual1);
            res.Source = bitmap;
            return res;
        }

        private Brush RndColor()
        {
            // RndInt(255) yields 0 to 254 for each channel.
            byte r = (byte)RndInt(255);
            byte g = (byte)RndInt(255);
            byte b = (byte)RndInt(255);
            return new SolidColorBrush(Color.FromRgb(r, g, b));
        }

        private int RndInt(int max)
        {
            return rnd.Next(max);
        }

        private String RndChr()
        {
            return rnd.Next(10).ToString();
        }

        private void Button_Click_1(object sender, RoutedEventArgs e)
        {
            // Builds new images and a new question.
            GenerImges();
        }


        private bool isValid(Button b, int Num)
        {
            List<String> l = b.Tag as List<String>;
            // Matches whole strings, so it works because each stored entry is a single digit.
            List<String> l2 = l.FindAll(x => x == Num.ToString());
            return l2.Count > 0;
        }

        private void Q_Click(object sender, RoutedEventArgs e)
        {
            // Toggles selection on each click. The handler was registered with handledEventsToo
            // set to true, so it still runs if the click is already marked handled.
            if (!(sender as Button).BorderThickness.Equals(T4))
                (sender as Button).BorderThickness = T4;
            else
                (sender as Button).BorderThickness = T1;
            // Solved only when no wrong button is selected and every button holding the digit is.
            // For example, if the digit is on 3 buttons, picking those 3 gives 0 wrong and 3 == 3;
            // picking only 2 of them, or adding any other button, gives the failure text.
            if (GetSelectBtnQ_not()==0)
            {
                if (GetSelectBtnQ() == ControlCount)
                {
                    BtnSend.Content = "Вы справились с заданием";
                }
                else {
                    BtnSend.Content = "Не решено";
                }
            }
            else {
                BtnSend.Content = "Не решено";
            }

        }
    }
}
