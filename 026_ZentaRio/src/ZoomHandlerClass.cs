using System.Collections.Generic;

namespace ZentaRio
{
    /// <summary>
    /// The history of the chart's X ranges: the first entry is the full view set by Reset, each
    /// zoom adds one, and RemoveLastZoom drops the last and gives back the one before it.
    /// </summary>
    public class ZoomHandlerClass
    {
        private readonly List<double[]> zooms = new List<double[]>();

        public void Reset(double minimum, double maximum)
        {
            zooms.Clear();
            zooms.Add(new[] { minimum, maximum });
        }

        public void AddZoom(double minimum, double maximum)
        {
            zooms.Add(new[] { minimum, maximum });
        }

        public int GetZoomCount()
        {
            return zooms.Count;
        }

        public void RemoveLastZoom(ref double minimum, ref double maximum)
        {
            if (zooms.Count > 1) zooms.RemoveAt(zooms.Count - 1);
            minimum = zooms[zooms.Count - 1][0];
            maximum = zooms[zooms.Count - 1][1];
        }
    }
}
