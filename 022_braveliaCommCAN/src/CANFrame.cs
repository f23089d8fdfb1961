namespace bravelia.Comm.CAN
{
    /// <summary>
    /// A CAN frame, as CANFrameDict keeps them by identifier; no caller reads a member of it.
    /// </summary>
    public sealed class CANFrame
    {
    }
}
