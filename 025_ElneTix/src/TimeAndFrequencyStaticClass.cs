using System;

namespace ElneTix
{
    /// <summary>
    /// The tolerance within which two sample times count as equal, and the highest sampling
    /// frequency of the series on the chart.
    /// </summary>
    public static class TimeAndFrequencyStaticClass
    {
        public static short tolleranzaTempiCifre = 6;
        public static double MaxFrequency = 0;

        public static double GetTolleranzaTempi()
        {
            return Math.Pow(10, -tolleranzaTempiCifre);
        }

        public static void ResetTolleranzaTempi()
        {
            MaxFrequency = 0;
        }
    }
}
