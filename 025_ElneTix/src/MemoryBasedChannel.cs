namespace ElneTix
{
    /// <summary>
    /// The channel values of a loaded part: a FileBasedChannel under the name its callers use.
    /// </summary>
    public class MemoryBasedChannel : FileBasedChannel
    {
        public MemoryBasedChannel(int _itemCount) : base(_itemCount)
        {
        }
    }
}
