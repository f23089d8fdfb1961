/*
 * Reads a bit operation from parser tokens: the shift direction with its shift count, and a
 * sign-extension flag. Each value is stored in a plain property for later use.
 */
using bravelia.Helpers;
using System.Collections.Generic;

namespace bravelia.ASAP2
{
    public sealed class A2LBIT_OPERATION : A2LNODE
    {
        internal A2LBIT_OPERATION(int startLine) : base(startLine) { }

        // bit operation type
        BITOPERATION_TYPE m_bitOperation;
        [System.ComponentModel.Category("Data")]
        public BITOPERATION_TYPE BitOperation
        {
            get { return m_bitOperation; }
            set { m_bitOperation = value; }
        }

        // shift value
        int m_count;
        [System.ComponentModel.Category("Data")]
        public int Count
        {
            get { return m_count; }
            set { m_count = value; }
        }

        bool m_signExtend;
        [System.ComponentModel.Category("Data")]
        public bool SignExtend
        {
            get { return m_signExtend; }
            set { m_signExtend = value; }
        }

        /// <summary>
        /// Scans tokens left to right. A shift keyword also consumes the next token as its count,
        /// while the sign-extend keyword stands alone. Unrecognised tokens are skipped one at a
        /// time. If both shift keywords appear, the later one overwrites BitOperation and Count.
        /// Always returns true.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            while (i < parameterList.Count)
            {
                string s = parameterList[i++];
                switch (s)
                {
                    case "LEFT_SHIFT":
                        BitOperation = BITOPERATION_TYPE.LEFT_SHIFT;
                        // For tokens LEFT_SHIFT, 3 this sets Count to 3 and resumes scanning after
                        // the 3.
                        Count = (int)parameterList[i++].parse2IntVal();
                        break;
                    case "RIGHT_SHIFT":
                        BitOperation = BITOPERATION_TYPE.RIGHT_SHIFT;
                        Count = (int)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_SignExtend:
                        SignExtend = true;
                        break;
                }
            }
            return true;
        }
    }
}
