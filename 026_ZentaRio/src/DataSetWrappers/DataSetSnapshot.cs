/*
 * Holds a labelled copy of a DataSet, taken with Copy when constructed.
 */
using System.Data;

namespace DataSetWrappers;

internal class DataSetSnapshot
{
	public string Label;

	public DataSet SnapshotData;

	public DataSetSnapshot(DataSet e, string o)
	{
		Label = "";
		SnapshotData = new DataSet();
		SnapshotData = e.Copy();
		Label = o;
	}
}
