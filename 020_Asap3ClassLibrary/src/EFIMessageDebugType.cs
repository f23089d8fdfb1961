namespace Asap3ClassLibrary
{
    /// <summary>
    /// The levels of MessageModule.SendDebugMessage that the ASAP3 server uses (10 and up: the
    /// communication layer).
    /// </summary>
    public static class EFIMessageDebugType
    {
        public const int ASAP3 = 10;
    }
}
