using System.Drawing;

namespace ZentaRio.Properties
{
    /// <summary>
    /// The pictures the chart reads: bluebar24 (the symbol of the time range selector's event
    /// markers), embedded as bluebar24.png.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap bluebar24
        {
            get { return new Bitmap(typeof(Resources).Assembly.GetManifestResourceStream("ZentaRio.Properties.bluebar24.png")); }
        }
    }
}
