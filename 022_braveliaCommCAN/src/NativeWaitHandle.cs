/*
 * Lets standard .NET wait calls block on an existing native handle.
 */
using System;
using Microsoft.Win32.SafeHandles;
using System.Threading;

namespace bravelia.Comm.CAN
{
    public sealed class NativeWaitHandle : WaitHandle
    {
        public NativeWaitHandle(IntPtr handle) : base()
        {
            // Passing false means disposing this wrapper never closes the native handle.
            SafeWaitHandle = new SafeWaitHandle(handle, false);
        }
    }
}
