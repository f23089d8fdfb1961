using System;
using System.Windows.Forms;

namespace ZentaRio;

public partial class EFIChart : UserControl
{
	private struct ChartPoint
	{
		public double XCoordinate;

		public double YCoordinate;

		public ChartPoint(double e, double o)
		{
			XCoordinate = e;
			YCoordinate = o;
		}
	}

	[Serializable]
	private sealed class PointSelectors
	{
		public static readonly PointSelectors Instance = new PointSelectors();

		public static Func<Arction.WinForms.Charting.AreaSeriesPoint, double> XSelector;

		public static Func<Arction.WinForms.Charting.AreaSeriesPoint, double> YSelector;

		public static Func<Arction.WinForms.Charting.AreaSeriesPoint, double> XValueSelector;

		public static Func<Arction.WinForms.Charting.AreaSeriesPoint, double> YValueSelector;

		internal double PickX(Arction.WinForms.Charting.AreaSeriesPoint item)
		{
			return item.X;
		}

		internal double PickY(Arction.WinForms.Charting.AreaSeriesPoint item)
		{
			return item.Y;
		}

		internal double ReadX(Arction.WinForms.Charting.AreaSeriesPoint item)
		{
			return item.X;
		}

		internal double ReadY(Arction.WinForms.Charting.AreaSeriesPoint item)
		{
			return item.Y;
		}
	}

	public enum ChartMode
	{
		FILEMODE,
		OSCILLOSCOPEMODE
	}

	public delegate int GetSeriesIndexFromGUIDDelegate(string GUID);

	public delegate void GridRefreshDelegate();

	public delegate int GridRowCountDelegate();

	public delegate object ReadGridFieldDelegate(int RowIndex, string FieldName);

	public delegate void SetCursorXDelegate(double X);

	public enum WORKERSTATUS
	{
		STILL,
		BOOKED,
		RUNNING
	}

	public delegate void WriteGridFieldDelegate(int RowIndex, string FieldName, object Value);
}
