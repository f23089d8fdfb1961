using System;

namespace Errors
{
    /// <summary>
    /// Exception raised by the wrapper.
    /// </summary>
    internal sealed class MdfException : ApplicationException
    {
        /// <summary>
        /// Carries only a message; no inner exception is kept.
        /// </summary>
        internal MdfException(string message) : base(message)
        {
        }
    }
}
