using System;
using CalneZa;

namespace ElneTix
{
    /// <summary>
    /// The charting tool's saved settings (ECTGPSettings in the user's application data folder).
    /// </summary>
    public static class SettingsStaticClass
    {
        public static ECTGPSettings ApplicationLevelSettingsObj = new ECTGPSettings(Environment.SpecialFolder.ApplicationData, "WelneRex");
    }
}
