using System;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;

namespace EvteLio.Properties
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [DebuggerNonUserCode]
    internal class Resources
    {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        internal Resources()
        {
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceManager
        {
            get
            {
                if (ReferenceEquals(resourceMan, null))
                {
                    var setting = new ResourceManager(@"ECTOscilloscope.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = setting;
                }
                return resourceMan;
            }
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set { resourceCulture = value; }
        }

        internal static Bitmap gear_16
        {
            get { return (Bitmap)ResourceManager.GetObject("gear_16", resourceCulture); }
        }

        internal static Bitmap gear_22
        {
            get { return (Bitmap)ResourceManager.GetObject("gear_22", resourceCulture); }
        }

        internal static Bitmap info
        {
            get { return (Bitmap)ResourceManager.GetObject("info", resourceCulture); }
        }

        internal static String Oscilloscope
        {
            get { return ResourceManager.GetString("Oscilloscope", resourceCulture); }
        }

        internal static Bitmap RedoDark
        {
            get { return (Bitmap)ResourceManager.GetObject("RedoDark", resourceCulture); }
        }

        internal static Bitmap reload
        {
            get { return (Bitmap)ResourceManager.GetObject("reload", resourceCulture); }
        }
    }
}
