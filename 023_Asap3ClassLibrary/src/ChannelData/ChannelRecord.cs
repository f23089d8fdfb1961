namespace ChannelData;

#region Using Directives

using System;

#endregion

class ChannelRecord
{
    #region Constructors

    /// <summary>
    /// Values are stored unchecked. Any Int16, including zero or negatives, is accepted, and a null
    /// variable name is kept.
    /// </summary>
    public ChannelRecord(Int16 emulatorLun, string variableName, Int16 mapIndex)
    {
        this.emulatorLun = emulatorLun;
        this.variableName = variableName;
        this.mapIndex = mapIndex;
    }

    #endregion

    #region Properties

    /// <summary>
    /// MapIndex is the only member that can change after construction. EmulatorLun and
    /// VariableName stay fixed.
    /// </summary>
    public Int16 MapIndex
    {
        get { return mapIndex; }
        set { mapIndex = value; }
    }
    public Int16 EmulatorLun
    {
        get { return emulatorLun; }
    }
    public string VariableName
    {
        get { return variableName; }
    }
    #endregion

    #region Fields

    private Int16 emulatorLun;
    private string variableName;
    private Int16 mapIndex;
    #endregion


}
