using System.Configuration;

namespace ZentaRio.Properties
{
    /// <summary>The chart's user settings: the order of the series grid's columns.</summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [UserScopedSetting, DefaultSettingValue("")]
        public string SeriesColumnOrder
        {
            get { return (string)this["SeriesColumnOrder"]; }
            set { this["SeriesColumnOrder"] = value; }
        }
    }
}
