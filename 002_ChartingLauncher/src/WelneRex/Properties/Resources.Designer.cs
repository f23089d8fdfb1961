using System.Drawing;
using System.Resources;

namespace WelneRex.Properties
{
    /// <summary>The pictures of the tool bar and menus (Resources.resx).</summary>
    internal static class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get { return resourceMan ?? (resourceMan = new ResourceManager("WelneRex.Properties.Resources", typeof(Resources).Assembly)); }
        }

        internal static Bitmap play_16 { get { return (Bitmap)ResourceManager.GetObject("play_16"); } }
        internal static Bitmap pause_16 { get { return (Bitmap)ResourceManager.GetObject("pause_16"); } }
        internal static Bitmap gear_16 { get { return (Bitmap)ResourceManager.GetObject("gear_16"); } }
        internal static Bitmap info { get { return (Bitmap)ResourceManager.GetObject("info"); } }
    }
}
