using System;
using System.Drawing;

namespace ZentaRio
{
    public static class ChartTools
    {
        /// <summary>
        /// The colour percent of the way from one colour to the other, each channel (alpha too)
        /// mixed linearly: 50 gives the middle of the two.
        /// </summary>
        public static Color CalcGradient(Color from, Color to, double percent)
        {
            Func<int, int, int> mix = (a, b) => (int)Math.Round(a + (b - a) * percent / 100.0);
            return Color.FromArgb(mix(from.A, to.A), mix(from.R, to.R), mix(from.G, to.G), mix(from.B, to.B));
        }
    }
}
