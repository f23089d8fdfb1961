using System.Reflection;

namespace WelneRex
{
    /// <summary>
    /// The requests other programs send the charting tool by window message (WndProc records them,
    /// the poll timer carries them out), and the program's title.
    /// </summary>
    public class ProjectLibrary
    {
        public static int extern_pending_notify_flag;
        public static bool extern_pending_quit;
        public static bool extern_pending_lang;
        public static bool extern_pending_windowstate_received;
        public static int extern_pending_windowstate_val;
        public static bool extern_pending_Ceiling_received;
        public static int extern_Pending_Ceiling_value;
        public static bool extern_Pending_Top_alignment;
        public static int extern_Pending_Top_value;
        public static bool extern_Pending_Left_alignment;
        public static int extern_Pending_Left_value;
        public static bool extern_Pending_Height_alignment;
        public static int extern_Pending_Height_value;
        public static bool extern_Pending_Width_alignment;
        public static int extern_Pending_Width_value;

        /// <summary>The screen's scale, shared with the chart (ZentaRio.ProjectLibrary).</summary>
        public static float screenBasedMultiplier
        {
            get { return ZentaRio.ProjectLibrary.screenBasedMultiplier; }
            set { ZentaRio.ProjectLibrary.screenBasedMultiplier = value; }
        }

        /// <summary>The assembly's title, else its name.</summary>
        public string GetAppTitle()
        {
            Assembly asm = typeof(ProjectLibrary).Assembly;
            object[] titles = asm.GetCustomAttributes(typeof(AssemblyTitleAttribute), false);
            return titles.Length == 1 ? ((AssemblyTitleAttribute)titles[0]).Title : asm.GetName().Name;
        }
    }
}
