/*
 * Gathers static helpers shared by the charting code: enums for line types and property items,
 * process-wide fields for the remote value interface, and small utilities. The utilities cover
 * form geometry, cleaning a name into identifier-like text, tolerant double comparison, palette
 * colours by index, UTF-8 Base64 round trips, grid column checks, time formatting and resizing 2-D
 * arrays. The methods are independent of one another, except that DesNormalizzaNomeC relies on
 * LeaveOnlyAllowedSymbolsInText.
 */
using System;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using ElneTix;
using CalneZa;
using DorroLio;
using RemotableChartValueGetSetInterface;

namespace ZentaRio;

public static class ProjectLibrary
{
	public enum LINETYPES
	{
		LINE,
		LINE_STAIRS,
		LINE_STAIRS_INVERTED,
		LINE_STAIRS_MIDPOINT,
		AREA,
		AREA_STAIRS,
		AREA_STAIRS_INVERTED,
		AREA_STAIRS_MIDPOINT
	}

	public enum PropertyGroup
	{
		MAIN
	}
	public enum PropertyItem
	{
		ChannelVisibility,
		AxisVisibility,
		Minimum_YAxis,
		Maximum_YAxis,
		FormatValue,
		Segment,
		Thickness,
		LineType
	}

	public static int currentProcessPID;

	public static float screenBasedMultiplier = 1f;

	public static EvmeLor EvmeLorObj;

	public static IRemotableChartValueGetSetInterface MyRemotableInterfaceAC;

	public static int ActualTop(Form frm)
	{
		// This is half the horizontal frame, taken as the border width. For example, Width 816
		// with client width 800 gives 8. Then Height 639 with client height 600 gives 639 - 600 -
		// 16 = 23.
		int num = (frm.Width - frm.ClientSize.Width) / 2;
		return frm.Height - frm.ClientSize.Height - 2 * num;
	}

	public static string DesNormalizzaNomeC(string Nome)
	{
		if (Nome == "")
		{
			return Nome;
		}
		string text = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_";
		Nome = LeaveOnlyAllowedSymbolsInText(Nome, text, "_");
		while (Nome.Contains("__"))
		{
			Nome = Nome.Replace("__", "_");
		}
		if ("0123456789".Contains(Nome.Substring(0, 1)))
		{
			Nome = "I" + Nome;
		}
		return Nome;
	}

	/// <summary>
	/// Builds the result one character at a time, keeping allowed characters and writing
	/// ReplacementsSymbol for the rest, so a one-character replacement keeps the length the same.
	/// An empty allowed set returns the text unchanged.
	/// </summary>
	private static string LeaveOnlyAllowedSymbolsInText(string SourceText, string AllowedSymbols, string ReplacementsSymbol)
	{
		string text = "";
		StringBuilder stringBuilder = new StringBuilder("");
		if (AllowedSymbols == "")
		{
			return SourceText;
		}
		for (int i = 0; i <= SourceText.Length - 1; i++)
		{
			text = SourceText.Substring(i, 1);
			if (AllowedSymbols.Contains(text))
			{
				stringBuilder.Append(text);
			}
			else
			{
				stringBuilder.Append(ReplacementsSymbol);
			}
		}
		return stringBuilder.ToString();
	}

	/// <summary>
	/// The comparison is strict: 1.0 and 1.05 with tolerance 0.1 are equal, but a difference
	/// exactly equal to the tolerance is not.
	/// </summary>
	public static bool DoubleAreEqual(double d1, double d2, double tolerance)
	{
		return Math.Abs(d1 - d2) < tolerance;
	}

	public static Color GetColorFromIndex(int index, CommonEnums.SIDE side = CommonEnums.SIDE.LEFT)
	{
		// The index wraps over the 16 default series colours, so indexes 1 and 17 give the same
		// colour; right-side series get a darkened shade of it.
		int index2 = index % 16;
		Color color = Arction.WinForms.Charting.DefaultColors.SeriesForBlackBackground[index2];
		if (side == CommonEnums.SIDE.RIGHT)
		{
			color = ControlPaint.Dark(color, 50f);
		}
		return color;
	}

	public static string FromBase64(string Base64)
	{
		// Starts from the input, so text that is not valid Base64 comes back unchanged after the
		// error is printed.
		string result = Base64;
		try
		{
			byte[] bytes = Convert.FromBase64String(Base64);
			result = Encoding.UTF8.GetString(bytes);
		}
		catch (Exception ex)
		{
			CommonModuleAC.SuperDebugPrint(ex.Message);
		}
		return result;
	}

	public static string ToBase64(string plainText)
	{
		byte[] bytes = Encoding.UTF8.GetBytes(plainText);
		// On a conversion error the result stays empty.
		string result = "";
		try
		{
			result = Convert.ToBase64String(bytes);
		}
		catch (Exception ex)
		{
			CommonModuleAC.SuperDebugPrint(ex.Message);
		}
		return result;
	}

	public static bool UsedColumn(DataGridView DataGrid, string ColumnName)
	{
		// Returns true at the first row whose cell in that column holds a non-empty string; an
		// empty grid gives false.
		foreach (DataGridViewRow row in DataGrid.Rows)
		{
			if (row.Cells[ColumnName].Value != null && (string)row.Cells[ColumnName].Value != "")
			{
				return true;
			}
		}
		return false;
	}

	/// <summary>
	/// Picks the shortest pattern that shows the largest non-zero unit, and sets morethansec when
	/// that unit is a minute or larger. FFFFFFF drops trailing zeros, so 75.5 seconds gives
	/// "01:15.5" with morethansec true, and 2.25 seconds gives "02.25" with it false.
	/// </summary>
	public static string StringTimeFromSeconds(double seconds, ref bool morethansec)
	{
		TimeSpan timeSpan = TimeSpan.FromSeconds(seconds);
		string result = "";
		morethansec = false;
		if (timeSpan.Days != 0)
		{
			result = timeSpan.ToString("dd\\ \\ hh\\:mm\\:ss\\.FFFFFFF");
			morethansec = true;
		}
		else if (timeSpan.Hours != 0)
		{
			result = timeSpan.ToString("hh\\:mm\\:ss\\.FFFFFFF");
			morethansec = true;
		}
		else if (timeSpan.Minutes != 0)
		{
			result = timeSpan.ToString("mm\\:ss\\.FFFFFFF");
			morethansec = true;
		}
		else
		{
			result = timeSpan.ToString("ss\\.FFFFFFF");
		}
		return result;
	}

	/// <summary>
	/// Copies each old row into the start of the same row of a new newCoNum by newRoNum array,
	/// treating both as flat row-major storage; new cells keep default(T). For example, a 2x3 array
	/// grown to 4x5 copies row 1 from offset 3 to offset 5. If a copy would run past the new array,
	/// Array.Copy throws, the method returns false and original is left as it was.
	/// </summary>
	public static bool ResizeArray<T>(ref T[,] original, int newCoNum, int newRoNum)
	{
		try
		{
			T[,] array = new T[newCoNum, newRoNum];
			int length = original.GetLength(1);
			int num = newRoNum;
			int upperBound = original.GetUpperBound(0);
			for (int i = 0; i <= upperBound; i++)
			{
				Array.Copy(original, i * length, array, i * num, length);
			}
			original = array;
			return true;
		}
		catch
		{
			return false;
		}
	}
}
