namespace ChannelData;

#region Using Directives

using System;

#endregion

class ChannelRecord
{
    #region Constructors

    /// <summary>
    /// Values are stored unchecked. Any Int16, including zero or negatives, is accepted, and a null
    /// label is kept.
    /// </summary>
    public ChannelRecord(Int16 code, string label, Int16 priority)
    {
        recordNr = code;
        blockId = label;
        lun = priority;
    }

    #endregion

    #region Properties

    /// <summary>
    /// Priority is the only member that can change after construction. Code and Label stay fixed.
    /// </summary>
    public Int16 Priority
    {
        get { return lun; }
        set { lun = value; }
    }
    public Int16 Code
    {
        get { return recordNr; }
    }
    public string Label
    {
        get { return blockId; }
    }
    #endregion

    #region Fields

    private Int16 recordNr;
    private string blockId;
    private Int16 lun;
    #endregion


}
