/*
 * Holds per-user settings through ApplicationSettingsBase: an export file prefix, a splitter
 * distance and a flag for whether the grid panel is expanded. Each property reads and writes the
 * base indexer under a key equal to its own name, so the key text and the property name must stay
 * identical. Callers reach the settings through the shared Default instance.
 */
using System.Configuration;

namespace EvteLio.Properties
{
    /// <summary>The oscilloscope's user settings: export file prefix and the grid panel's layout.</summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        /// <summary>
        /// Synchronized wraps the instance so that access from more than one thread is serialized.
        /// </summary>
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [UserScopedSetting, DefaultSettingValue("")]
        public string filePrefix
        {
            get { return (string)this["filePrefix"]; }
            set { this["filePrefix"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("300")]
        public int gridAndChartSliptter_SplitterDistance
        {
            get { return (int)this["gridAndChartSliptter_SplitterDistance"]; }
            set { this["gridAndChartSliptter_SplitterDistance"] = value; }
        }

        /// <summary>
        /// The default text "True" is converted to a bool, so the panel starts expanded until a
        /// saved value replaces it.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("True")]
        public bool gridPanelIsExpanded
        {
            get { return (bool)this["gridPanelIsExpanded"]; }
            set { this["gridPanelIsExpanded"] = value; }
        }
    }
}
