/*
 * Declares the event argument and exception types that the ASAP2 parser and writer pass to
 * callers.
 */
using bravelia.ASAP2.Helpers;
using System;

namespace bravelia.ASAP2
{
    public sealed class A2LParserProgressEventArgs : EventArgs
    {
        /// <summary>
        /// LinesProcessed against LinesMax gives the progress ratio; for example, 250 of 1000 means
        /// a quarter of the lines are done.
        /// </summary>
        public readonly int LinesProcessed;
        public readonly int LinesMax;

        internal A2LParserProgressEventArgs(int linesProcessed, int linesMax)
        {
            this.LinesMax = linesMax;
            this.LinesProcessed = linesProcessed;
        }
    }

    public sealed class AdditiveDescriptionEventArgs : EventArgs
    {
        string _descriptionAddition;
        /// <summary>
        /// The setter is public but the getter internal, so event subscribers can supply extra
        /// description text that only this library reads back; it starts as null, meaning nothing
        /// to add.
        /// </summary>
        public string DescriptionAddition
        {
            internal get => _descriptionAddition;
            set => _descriptionAddition = value;
        }

        public AdditiveDescriptionEventArgs()
        {
            this._descriptionAddition = null;
        }
    }


    /// <summary>
    /// The constructor is internal, so callers can catch this exception but only the library raises
    /// it; the same holds for the other exceptions here.
    /// </summary>
    public sealed class NonCompliantException : ApplicationException
    {
        internal NonCompliantException(string message) : base(message) { }
    }


    public sealed class WriterException : ApplicationException
    {
        readonly A2LNODE _node;
        /// <summary>
        /// The node being written when the failure occurred, so callers can see which element the
        /// error concerns.
        /// </summary>
        public A2LNODE Node { get => this._node; }


        internal WriterException(A2LNODE node, string message, Exception innerException) : base(message, innerException)
        {
            this._node = node;
        }
    }


    internal sealed class InternalParseException : ApplicationException
    {
        internal InternalParseException(string message) : base(message) { }
    }
}
