/*
 * Parses a channel hierarchy block and, recursively, its whole tree of child blocks from an MDF 4
 * stream. The constructor reads the header links, then the dependency count and hierarchy type,
 * then the name and comment text blocks. It then walks the children by following the first-child
 * link and each child's next link. One set of visited positions is shared by the whole recursion,
 * so a link back to a block already read raises an exception instead of recursing forever.
 * Afterwards createDependencies resolves the stored dependency links against a map of blocks keyed
 * by address.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V4
{
    public sealed class CHBLOCKV4 : BLOCKBASEV4, IDependencyBlock, IMDFBlock
    {
        /// mandatory
        internal long _chNext;
        private readonly List<long> _linkList;
        private string _name;
        private string _comment;
        private readonly HierarchyType _hierarchyType;
        // Optional
        private readonly List<DependencyType> _dependencies;
        private readonly List<CHBLOCKV4> _chBlocks;

        internal CHBLOCKV4(BinaryReader br) : this(br, new HashSet<long>())
        {
        }

        private CHBLOCKV4(BinaryReader br, HashSet<long> visited)
        {
            // HashSet.Add returns false for a position already seen anywhere in this tree, which
            // catches cycles through child or next links alike.
            if (!visited.Add(br.BaseStream.Position))
            {
                throw new InvalidDataException("MDF V4 channel hierarchy contains a loop");
            }

            _linkList = new();
            _name = string.Empty;
            _comment = string.Empty;

            _dependencies = new();
            _chBlocks = new();

            readData(br, out long[] linkList);
            var nameAddr = 0L;
            var commentAddr = 0L;

            // read link list
            var l = 0L;
            for (int i = 0; i < linkList.Length; i++)
            {
                var link = linkList[i];
                switch (i)
                {
                    case 0: _chNext = link; break;
                    case 1: l = link; break;
                    case 2: nameAddr = link; break;
                    case 3: commentAddr = link; break;
                    // Links from index 4 on are dependency triples; zero links are kept so the
                    // triples stay aligned.
                    default:
                        _linkList.Add(link);
                        break;
                }
            }

            // Fixed data after the links: a 32-bit dependency count, a one-byte hierarchy type and
            // three reserved bytes.
            var ldn = br.ReadUInt32();
            _hierarchyType = (HierarchyType)br.ReadByte();
            _ = br.BaseStream.Position += 3;

            // Takes at most ldn triples and stops once no link is left to start one.
            for (int i = 0, j = 0; i < ldn && j < _linkList.Count; i++, j += 3)
            {
                // With 10 links, 6 remain in _linkList; ldn = 2 yields triples (0,1,2) and
                // (3,4,5), while ldn = 3 still yields only those two.
                _dependencies.Add(new(_linkList[j], _linkList[j + 1], _linkList[j + 2]));
            }

            _name = new TXBLOCKV4(br, nameAddr).Text;
            _comment = new TXBLOCKV4(br, commentAddr).Text;
            // The next link of this block itself is not followed here, only the children's. Each
            // child reads its own subtree before its next sibling is read.
            var p = l;
            while (p > 0)
            {
                br.BaseStream.Position = p;
                var b = new CHBLOCKV4(br, visited);
                _chBlocks.Add(b);
                p = b._chNext;
            }
        }

        [Category("Data")] public override string Name { get => _name; protected set => _name = value; }
        [Category("Data")] public string Comment { get => _comment; set => _comment = value; }
        [Category("Data")] public HierarchyType HierarchyType => _hierarchyType;
        [Category("Data")] public List<DependencyType> Dependencies => _dependencies;
        [Category("Data")] public List<CHBLOCKV4> CHBlocks => _chBlocks;

        /// <summary>
        /// Walks the list backwards so that RemoveAt does not shift entries still to be visited.
        /// Dependencies whose links do not resolve are dropped, and then each child is processed
        /// the same way.
        /// </summary>
        void IDependencyBlock.createDependencies(IDictionary<long, IMDFBlock> references)
        {
            for (int i = Dependencies.Count - 1; i >= 0; i--)
            {
                if (!Dependencies[i].createDependencies(references))
                {
                    Dependencies.RemoveAt(i);
                }
            }

            foreach (var ch in CHBlocks)
            {
                ((IDependencyBlock)ch).createDependencies(references);
            }
        }
    }
}
