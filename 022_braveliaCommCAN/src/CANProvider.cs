namespace bravelia.Comm.CAN
{
    /// <summary>
    /// CAN identifiers as the A2L transport layers show them.
    /// </summary>
    public static class CANProvider
    {
        /// <summary>
        /// Bit 31 of an identifier marks an extended (29 bit) one.
        /// </summary>
        public const uint ExtendedFlag = 0x80000000;

        /// <summary>
        /// "cmd/resp" in hexadecimal, an extended identifier followed by x, e.g. "0x7E0/0x18DAF110x".
        /// </summary>
        public static string toCANIDPairString(uint cmd, uint resp) => toCANIDString(cmd) + "/" + toCANIDString(resp);

        private static string toCANIDString(uint id) => string.Format("0x{0:X}{1}", id & ~ExtendedFlag, (id & ExtendedFlag) != 0 ? "x" : string.Empty);
    }
}
