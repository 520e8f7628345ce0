/*
 * Converts between unsigned integers, their text forms and byte lists in either byte order.
 * Parsing accepts decimal text or hex text with a 0x prefix. Writing puts a value into a fixed
 * two, four or eight byte list, or into a chosen count of bytes. Reading rebuilds a value from at
 * most the last two, four or eight bytes of a list. The methods share no state, so they can be
 * called in any order.
 */
using System;
using System.Collections.Generic;
using ECMPlugin.Views.Interfaces;
using System.Globalization;

namespace Common
{
    public static class CConversions
    {
        /// <summary>
        /// Wraps a single byte in a one-element list, matching the list shape the other conversions
        /// return.
        /// </summary>
        public static List<byte> ByteToList(byte Value)
        {
            List<byte> Temp = new List<byte>(1);

            Temp.Add(Value);

            return Temp;
        }
 
        /// <summary>
        /// Returns false with Value 0 when parsing fails; for example "0x1F" gives 31, and " 42 "
        /// gives 42 after trimming.
        /// </summary>
        public static bool TryStringToUInt64(string StrVal, out UInt64 Value)
        {
            bool Success = false;

            Value = 0;

            StrVal = StrVal.Trim();

            // The prefix check is case-insensitive, so "0X1f" also takes the hex path; the two
            // prefix characters are cut off before parsing.
            if (StrVal.ToLower().StartsWith("0x"))
            {
                // A bare "0x" has no digits and returns false without calling TryParse.
                if (StrVal.Length >= 3)
                {
                    Success = UInt64.TryParse(StrVal.Substring(2, StrVal.Length - 2), NumberStyles.HexNumber, null, out Value);
                }
            }
            else
            {
                Success = UInt64.TryParse(StrVal, out Value);
            }

            return Success;

        }

        public static bool TryStringToUInt32(string StrVal, out UInt32 Value)
        {
            bool Success = false;

            Value = 0;

            StrVal = StrVal.Trim();

            if (StrVal.ToLower().StartsWith("0x"))
            {
                if (StrVal.Length >= 3)
                {
                    Success = UInt32.TryParse(StrVal.Substring(2, StrVal.Length - 2), NumberStyles.HexNumber, null, out Value);
                }
            }
            else
            {
                Success = UInt32.TryParse(StrVal, out Value);
            }

            return Success;
        }

        /// <summary>
        /// MSB chooses big-endian order: 0x1234 gives [0x12, 0x34] when true and [0x34, 0x12] when
        /// false.
        /// </summary>
        public static List<byte> UInt16ToList(UInt16 Value, bool MSB)
        {
            List<byte> Temp = new List<byte>(2);

            if (MSB)
            {
                Temp.Add((byte)(Value >> 8));
                Temp.Add((byte)(Value));
            }
            else
            {
                Temp.Add((byte)(Value));
                Temp.Add((byte)(Value >> 8));
            }

            return Temp;
        }

        public static List<byte> UInt32ToList(UInt32 Value, bool MSB)
        {
            List<byte> Temp = new List<byte>(4);

            if (MSB)
            {
                Temp.Add((byte)(Value >> 24));
                Temp.Add((byte)(Value >> 16));
                Temp.Add((byte)(Value >> 8));
                Temp.Add((byte)(Value));
            }
            else
            {
                Temp.Add((byte)(Value));
                Temp.Add((byte)(Value >> 8));
                Temp.Add((byte)(Value >> 16));
                Temp.Add((byte)(Value >> 24));
            }

            return Temp;
        }

        public static List<byte> UInt64ToList(UInt64 Value, bool MSB)
        {
            List<byte> Temp = new List<byte>(8);

            if (MSB)
            {
                Temp.Add((byte)(Value >> 56));
                Temp.Add((byte)(Value >> 48));
                Temp.Add((byte)(Value >> 40));
                Temp.Add((byte)(Value >> 32));
                Temp.Add((byte)(Value >> 24));
                Temp.Add((byte)(Value >> 16));
                Temp.Add((byte)(Value >> 8));
                Temp.Add((byte)(Value));
            }
            else
            {
                Temp.Add((byte)(Value));
                Temp.Add((byte)(Value >> 8));
                Temp.Add((byte)(Value >> 16));
                Temp.Add((byte)(Value >> 24));
                Temp.Add((byte)(Value >> 32));
                Temp.Add((byte)(Value >> 40));
                Temp.Add((byte)(Value >> 48));
                Temp.Add((byte)(Value >> 56));
            }

            return Temp;
        }

        /// <summary>
        /// Writes only the low ByteLength bytes of Value. For example, 0x123456 with ByteLength 3
        /// and LSBFirst false gives [0x12, 0x34, 0x56].
        /// </summary>
        public static List<byte> UInt64ToList(UInt64 Value, bool LSBFirst, int ByteLength)
        {
            // A length of 0 is allowed and yields an empty list; above 8 there would be no more
            // bytes in a UInt64.
            if ((ByteLength < 0) || (ByteLength > 8))
            {
                throw new ArgumentException("UInt64ToList - Bytelength must be between 0 and 8.");
            }

            List<byte> Temp = new List<byte>();


            for (int i = 0; i < ByteLength; i++)
            {
                if (LSBFirst)
                {
                    Temp.Add((byte)(Value >> i * 8));
                  
                }
                else
                {
                    // Starting at the highest kept byte puts the most significant byte first.
                    Temp.Add((byte)(Value >> (ByteLength - i - 1) * 8));

                }
            }
            return Temp;
        }

        /// <summary>
        /// Reads only the first element and returns 0 for an empty list.
        /// </summary>
        public static byte ListToByte(List<byte> Value)
        {
            byte Temp = 0;

            for (int i = 0; (i < Value.Count) && (i < 1); i += 1)
            {
                Temp = Value[i];
            }

            return Temp;
        }

        /// <summary>
        /// The loop starts at Count minus 2, so only the last two bytes are read. With MSB set,
        /// [0x12, 0x34] gives 0x1234, and [0x34, 0x12] read without MSB gives the same value.
        /// </summary>
        public static UInt16 ListToUInt16(List<byte> Value, bool MSB)
        {
            UInt16 Temp = 0;

            for (int i = Math.Max(0, Value.Count - 2); i < Value.Count; i += 1)
            {
                if (MSB)
                {
                    // Shifting the earlier bytes up before adding the next byte builds a
                    // big-endian value.
                    Temp <<= 8;
                    Temp = (UInt16)(Temp + Value[i]);
                }
                else
                {
                    Temp = (UInt16)(Temp + (UInt16)(Value[i] << (8 * i)));
                }
            }
            
            return Temp;
        }

        public static UInt32 ListToUInt32(List<byte> Value, bool MSB)
        {
            UInt32 Temp = 0;

            // Reads at most the last four bytes; a list shorter than four is read as is, and an
            // empty list gives 0.
            for (int i = Math.Max(0, Value.Count - 4); i < Value.Count; i += 1)
            {
                if (MSB)
                {
                    Temp <<= 8;
                    Temp = (UInt32)(Temp + Value[i]);
                }
                else
                {
                    Temp += ((UInt32)Value[i] << (8 * i)); 
                }
            }
            
            return Temp;
        }

        public static UInt64 ListToUInt64(List<byte> Value, bool MSB)
        {
            UInt64 Temp = 0;

            // Reads at most the last eight bytes, in the same way as the narrower readers.
            for (int i = Math.Max(0, Value.Count - 8); i < Value.Count; i += 1)
            {
                if (MSB)
                {
                    Temp <<= 8;
                    Temp = (UInt64)(Temp + Value[i]);
                }
                else
                {
                    Temp += ((UInt64)Value[i] << (8 * i)); 
                }
            }
        
            return Temp;
        }
    }
}
