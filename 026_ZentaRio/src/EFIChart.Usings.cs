using System.Windows.Forms;


using ElneTix;

using CalneZa;

using static ElneTix.CommonEnums;

using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.Views.ViewXY;

using DevComponents.DotNetBar.Controls;
using DevComponents.DotNetBar.Layout;

using RemotableChartValueGetSetInterface;

using DevComponents.DotNetBar;





namespace ZentaRio
{
	public partial class EFIChart : UserControl
	{
	}
}
