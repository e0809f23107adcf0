// Stand-in for the host API (not the real host): colours by index or by RGB, transparency.
using System;

namespace Autodesk.AutoCAD.Colors
{
    public enum ColorMethod { ByLayer = 0xC0, ByBlock = 0xC1, ByColor = 0xC2, ByAci = 0xC3, None = 0xC8 }

    /// <summary>A colour given by index (the 256-entry palette) or by RGB.</summary>
    public sealed class Color
    {
        public ColorMethod ColorMethod { get; }
        readonly short index;
        readonly System.Drawing.Color rgb;
        Color(ColorMethod m, short i, System.Drawing.Color c) { ColorMethod = m; index = i; rgb = c; }

        public static Color FromColorIndex(ColorMethod method, short colorIndex)
        {
            if (method == ColorMethod.ByLayer) colorIndex = 256;
            else if (method == ColorMethod.ByBlock) colorIndex = 0;
            var m = colorIndex == 256 ? ColorMethod.ByLayer : colorIndex == 0 ? ColorMethod.ByBlock : ColorMethod.ByAci;
            return new Color(m, colorIndex, Palette(colorIndex));
        }
        public static Color FromRgb(byte red, byte green, byte blue) =>
            new Color(ColorMethod.ByColor, Nearest(red, green, blue), System.Drawing.Color.FromArgb(red, green, blue));
        public static Color FromColor(System.Drawing.Color c) => FromRgb(c.R, c.G, c.B);

        public short ColorIndex => index;
        public System.Drawing.Color ColorValue => rgb;
        public byte Red => rgb.R;
        public byte Green => rgb.G;
        public byte Blue => rgb.B;
        public override string ToString() => ColorMethod == ColorMethod.ByColor ? rgb.R + "," + rgb.G + "," + rgb.B : index.ToString();
        /// <summary>Colours are equal by method, index and RGB, as the host compares them.</summary>
        public override bool Equals(object o) => o is Color c && c.ColorMethod == ColorMethod && c.index == index && c.rgb.ToArgb() == rgb.ToArgb();
        public override int GetHashCode() => index ^ rgb.ToArgb();
        public static bool operator ==(Color a, Color b) => a is null ? b is null : a.Equals(b);
        public static bool operator !=(Color a, Color b) => !(a == b);

        /// <summary>RGB of a palette index: 1-9 the named colours, 10-249 24 hues in 5 shades (full and pale),
        /// 250-255 greys; 0 and 256 (by block, by layer) show white.</summary>
        internal static System.Drawing.Color Palette(int i)
        {
            int[][] basic = { new[] { 255, 255, 255 }, new[] { 255, 0, 0 }, new[] { 255, 255, 0 }, new[] { 0, 255, 0 }, new[] { 0, 255, 255 },
                              new[] { 0, 0, 255 }, new[] { 255, 0, 255 }, new[] { 255, 255, 255 }, new[] { 128, 128, 128 }, new[] { 192, 192, 192 } };
            if (i < 0 || i > 255) i = 7;
            if (i < 10) return System.Drawing.Color.FromArgb(basic[i][0], basic[i][1], basic[i][2]);
            if (i >= 250) { int g = 51 + (i - 250) * 204 / 5; return System.Drawing.Color.FromArgb(g, g, g); }
            double hue = (i - 10) / 10 * 15.0, v = new[] { 1.0, 0.65, 0.5, 0.3, 0.15 }[(i % 10) / 2], sat = i % 2 == 0 ? 1.0 : 0.5;
            double h = hue / 60, f = h - Math.Floor(h);
            double p = v * (1 - sat), q = v * (1 - sat * f), t = v * (1 - sat * (1 - f));
            double[] rgb;
            switch ((int)Math.Floor(h) % 6)
            {
                case 0: rgb = new[] { v, t, p }; break;
                case 1: rgb = new[] { q, v, p }; break;
                case 2: rgb = new[] { p, v, t }; break;
                case 3: rgb = new[] { p, q, v }; break;
                case 4: rgb = new[] { t, p, v }; break;
                default: rgb = new[] { v, p, q }; break;
            }
            return System.Drawing.Color.FromArgb((int)(rgb[0] * 255), (int)(rgb[1] * 255), (int)(rgb[2] * 255));
        }
        static short Nearest(int r, int g, int b)
        {
            short best = 7; int bd = int.MaxValue;
            for (short i = 1; i < 256; i++)
            {
                var c = Palette(i);
                int d = (c.R - r) * (c.R - r) + (c.G - g) * (c.G - g) + (c.B - b) * (c.B - b);
                if (d < bd) { bd = d; best = i; }
            }
            return best;
        }
    }

    /// <summary>
    /// Only an alpha value is held here, whereas AutoCAD's Transparency also carries a method (by
    /// layer, by block or by alpha).
    /// </summary>
    public struct Transparency
    {
        public byte Alpha { get; }
        public Transparency(byte alpha) { Alpha = alpha; }
    }
}
