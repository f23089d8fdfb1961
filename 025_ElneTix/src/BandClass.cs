/*
 * Holds one custom alarm band as a start value, end value and index, all set by the constructor.
 */
namespace ElneTix
{
    /// <summary>
    /// 自定义报警区间
    /// StartValue:起始值
    /// EndValue:结束值
    /// </summary>
    public class BandClass
    {
        public double StartValue;
        public double EndValue;
        public int BandIndex;
        /// <summary>
        /// Arguments are stored as given; sv is not checked against ev.
        /// </summary>
        public BandClass(double sv, double ev,int index)
        {
            BandIndex = index;
            StartValue = sv;
            EndValue = ev;
        }
    }
}
