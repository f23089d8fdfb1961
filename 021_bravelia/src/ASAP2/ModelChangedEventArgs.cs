/*
 * Event data telling listeners what kind of model change happened and which nodes it affected.
 */
using System;
using System.Collections.Generic;

namespace bravelia.ASAP2
{
    public sealed class ModelChangedEventArgs : EventArgs
    {
        public readonly A2LChangedType Type;
        public readonly IEnumerable<A2LNODE> Nodes;

        internal ModelChangedEventArgs(A2LChangedType type, IEnumerable<A2LNODE> nodes)
        {
            this.Type = type;
            this.Nodes = nodes;
        }

        /// <summary>
        /// Wraps a single node in a one-element array, so handlers can always enumerate Nodes
        /// whichever constructor was used.
        /// </summary>
        internal ModelChangedEventArgs(A2LChangedType type, A2LNODE node)
        {
            this.Type = type;
            this.Nodes = new[] { node };
        }
    }
}
