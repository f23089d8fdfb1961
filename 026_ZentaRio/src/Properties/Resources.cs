using System.Drawing;

namespace ZentaRio.Properties
{
    /// <summary>
    /// The pictures the chart reads, embedded beside this file: bluebar24 (the symbol of the
    /// range markers), downleft_18 and upright_18 (the orientation button).
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Get(string name)
        {
            return new Bitmap(typeof(Resources).Assembly.GetManifestResourceStream("ZentaRio.Properties." + name + ".png"));
        }

        internal static Bitmap bluebar24 { get { return Get("bluebar24"); } }
        internal static Bitmap downleft_18 { get { return Get("downleft_18"); } }
        internal static Bitmap upright_18 { get { return Get("upright_18"); } }
    }
}
