/*
 * Extension methods that read and write single bits and bit ranges in bytes and byte arrays. The
 * single-byte helpers count bits from the least significant bit, while the byte-array helpers
 * count from the most significant bit of element 0 onward. Cut copies a bit range into a new
 * right-aligned array, and GetInteger turns that array into an int.
 */
using System;
using System.Collections;

namespace ElneTix
{
    public static class BitUtils
    {
        public static byte[] ToByteArray(this BitArray bits, bool fromOldestBit)
        {
            // Rounds up to whole bytes, so 10 bits give (9)/8+1 = 2 bytes.
            var bytes = new byte[(bits.Length - 1) / 8 + 1];
            var byteIndex = 0;
            var bitIndex = 0;

            for (var i = 0; i < bits.Length; i++)
            {
                if (bits[i])
                {
                    // With fromOldestBit, bit 0 lands in the top position of byte 0, the same
                    // order the byte-array GetBit and SetBit use.
                    if (fromOldestBit) bytes[byteIndex] |= (byte)(1 << ((7 - bitIndex)));
                    else bytes[byteIndex] |= (byte)(1 << (bitIndex));
                }
                bitIndex++;
                if (bitIndex == 8)
                {
                    bitIndex = 0;
                    byteIndex++;
                }
            }
            return bytes;
        }

        

        public static bool GetBit(this byte pByte, int bitNo)
        {
            return (pByte & (1 << bitNo)) != 0;
        }

        public static byte SetBit(this byte pByte, int bitNo, bool value)
        {
            byte result;
            if (value)
            {
                result = Convert.ToByte(pByte | (1 << bitNo));
            }
            else
            {
                result = Convert.ToByte(pByte & ~(1 << bitNo));
            }

            return result;
        }

        public static byte GetValue(this byte pByte, int bitStart, int bitEnd)
        {
            // Example: pByte 0b10110100 with bitStart 2 and bitEnd 4 shifts to 0b101101, and the
            // 3-bit mask 0b111 leaves 0b101 = 5.
            byte b = Convert.ToByte(pByte >> bitStart);
            int length = bitEnd - bitStart + 1;
            byte c = Convert.ToByte((1 << length) - 1);
            byte value = Convert.ToByte(b & c);

            return value;
        }

        public static bool GetBit(this byte[] array, int bitNo)
        {
            // bitNo 10 selects array[1] with mask 1 << 5, the third bit from the top.
            int lMask = 1 << (7 - bitNo % 8);
            return (array[bitNo / 8] & lMask) != 0;
        }

        public static void SetBit(this byte[] array, int bitNo, bool value)
        {
            int lMask = 1 << (7 - bitNo % 8);
            if (value)
            {
                array[bitNo / 8] = Convert.ToByte(array[bitNo / 8] | lMask);
            }
            else
            {
                array[bitNo / 8] = Convert.ToByte(array[bitNo / 8] & ~lMask);
            }
        }


        public static byte[] Cut(this byte[] array, int bitStart, int bitEnd)
        {
            var totalLengthInBit = bitEnd - bitStart + 1;

            var result = new byte[(totalLengthInBit-1) / 8 + 1];
         
            
            var index = bitStart;
            // Leading padding right-aligns the range so its last bit becomes the lowest bit of the
            // last byte; 12 bits give 2 bytes, written at positions 4 to 15.
            var resultIndex = totalLengthInBit%8 == 0 ? 0 : 8-totalLengthInBit%8;
            

            for (var i = resultIndex; i < totalLengthInBit + resultIndex; i++)
            {
                var bit = array.GetBit(index);
                result.SetBit(i,bit);
                index++;
            }
            return result;
        }

        public static int GetInteger(this byte[] array, int bitStart, int bitEnd)
        {
            return ReverseBytesAndConvert(array.Cut(bitStart,bitEnd));
        }

        private static int ReverseBytesAndConvert(byte[] b)
        {
            // Cut returns the most significant byte first, so reversing puts the low byte first
            // for BitConverter.ToInt32 on a little-endian machine; unused high bytes stay zero.
            var reverseArray = new byte[4];
            for (var j = 0; j < b.Length; j++)
            {
                reverseArray[j] = b[b.Length - j - 1];
            }

            return BitConverter.ToInt32(reverseArray, 0);
        }
    }
}
