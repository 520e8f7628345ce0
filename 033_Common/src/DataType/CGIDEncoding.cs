/*
 * Parses and validates a byte-level data encoding laid out as version, data characteristics with
 * the data order in bits 0x18, a two-byte bit length with the high byte first, data type,
 * substructure length, then a substructure of scaling index, unit index, offset sign and offset
 * bytes. Validation runs whenever an encoding is set and, as a side effect, loads the scale and
 * unit factors from the database. Decode and Encode convert between raw data bytes and scaled
 * doubles through DecodeValue and EncodeValue, and GetRawData rebuilds the byte layout.
 */
using System;
using System.Collections.Generic;
using System.Text;
using UnversionedData.Functions;
using ECMPlugin.Views.Interfaces;

namespace Common.DataType
{
    /// <summary>
    /// As specified in RP1210C - Appendix E.
    /// </summary>
    public class CGIDEncoding
    {
        /// <summary>
        /// The stored encoding bytes, header first; every field property reads from this list by
        /// position.
        /// </summary>
        private List<byte> m_Encoding;
        /// <summary>
        /// Filled by ValidityCheck from the database entry at ScalingIndex; stays 0 when the
        /// encoding is not numeric or validation stopped earlier.
        /// </summary>
        private double m_ScaleFactor;
        /// <summary>
        /// Filled, along with m_UnitOffset, by ValidityCheck from the database entry at UnitIndex.
        /// </summary>
        private double m_UnitScaleFactor;
        private double m_UnitOffset;
        /// <summary>
        /// Source of the scaling and unit lookups; the copy constructor shares the same reference.
        /// </summary>
        private IPluginDatabaseInterfaceV1 m_Database;


        /// <summary>
        /// Tests whether a valid encoding starts at Start without throwing, and reports its total
        /// byte count so a caller can step past it. Example: if the byte at Start + 5 is 4, ten
        /// bytes are taken and EncodingCount becomes 10.
        /// </summary>
        public static bool ContainsEncoding(List<byte> Encoding, int Start, IPluginDatabaseInterfaceV1 Database, out int EncodingCount)
        {
            bool ContainsEncoding = false;
            EncodingCount = 0;
            // Both bounds are needed before GetRange: at least six header bytes from Start, and
            // room for the declared substructure. The second test compares against the part of
            // the list after Start.
            if (((Encoding.Count - Start) >= 6) && ((Encoding[Start + 5] + 6) <= (Encoding.Count - Start)))
            {
                // The private constructor skips SetEncoding, so a failed check returns false
                // instead of throwing.
                CGIDEncoding TestEncoding = new CGIDEncoding();
                // Because exactly the declared substructure length is taken, the length-match test
                // in ValidityCheck always passes here.
                TestEncoding.m_Encoding = Encoding.GetRange(Start, (Encoding[Start + 5] + 6));
                TestEncoding.m_Database = Database;
                ContainsEncoding = ValidityCheck(TestEncoding, false);
                if (ContainsEncoding)
                {
                    EncodingCount = TestEncoding.EncodingLength;
                }
            }
            return ContainsEncoding;
        }

        /// <summary>
        /// Checks the structure of an encoding and, for numeric types, loads m_UnitScaleFactor,
        /// m_UnitOffset and m_ScaleFactor through the out arguments, so a numeric instance has
        /// usable factors only after a successful run. Structural checks continue after a failure,
        /// so FailureReason holds the last message set, but the database lookups are skipped once
        /// Valid is false.
        /// </summary>
        private static bool ValidityCheck(CGIDEncoding EncodingToCheck, bool ThrowExceptionOnFailure)
        {
            bool Valid = true;
            string FailureReason = string.Empty;

            if (EncodingToCheck.SubstructureLength != EncodingToCheck.Substructure.Count)
            {
                FailureReason = "Specified substructure length does not match substructure length.";
                Valid = false;
            }

            // Offset types need four to eight substructure bytes and a nonzero offset; other
            // numeric types need at least the scaling and unit index bytes. An offset type with
            // fewer than four substructure bytes has HasOffset false and falls to the two-byte
            // rule instead.
            if (EncodingToCheck.Numeric)
            {
                if (EncodingToCheck.HasOffset)
                {
                    if (EncodingToCheck.SubstructureLength < 4)
                    {
                        FailureReason = "Offset GID contained no offset.";
                        Valid = false;
                    }
                    else if ((EncodingToCheck.SubstructureLength > 8) || (EncodingToCheck.Offset == 0))
                    {
                        FailureReason = "Invalid offset length.";
                        Valid = false;
                    }
                }
                else if (EncodingToCheck.SubstructureLength < 2)
                {
                    FailureReason = "Numeric GID does not contain the required substructure fields.";
                    Valid = false;
                }

                // The unit lookup runs first; if it fails, the scale lookup is skipped.
                if (Valid && !(EncodingToCheck.m_Database.GetUnitScalingAndOffset(EncodingToCheck.UnitIndex, out EncodingToCheck.m_UnitScaleFactor, out EncodingToCheck.m_UnitOffset)))
                {
                    FailureReason = "Numeric GID contains a unit multiplier but it is not in the database.";
                    Valid = false;
                }

                // The scale factor is looked up with ScalingIndex.
                if (Valid && !(EncodingToCheck.m_Database.GetScaleFactor(EncodingToCheck.ScalingIndex, out EncodingToCheck.m_ScaleFactor)))
                {
                    FailureReason = "Numeric GID contains a scale factor but it is not in the database.";
                    Valid = false;
                }
            }

            // With ThrowExceptionOnFailure false the reason is dropped and only the result is
            // returned.
            if(!Valid)
            {
                if(ThrowExceptionOnFailure)
                {
                    throw new Exception(FailureReason);
                }
            }
            return Valid;
        }

        /// <summary>
        /// Rejects a null database before anything else; SetEncoding then copies and validates the
        /// bytes, throwing on an invalid encoding, so any instance built here has passed
        /// ValidityCheck.
        /// </summary>
        public CGIDEncoding(List<byte> Encoding, IPluginDatabaseInterfaceV1 Database)
        {
            if (Database == null)
            {
                throw new System.ArgumentNullException("IGIDDatabase Database");
            }
            m_Database = Database;
            SetEncoding(Encoding);
        }

        /// <summary>
        /// Used only by ContainsEncoding, which fills the fields directly.
        /// </summary>
        private CGIDEncoding()
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        public CGIDEncoding(CGIDEncoding GID)
        {
            // Takes the already looked-up factors instead of re-running validation, and copies the
            // bytes into a new list so the two instances do not share encoding storage.
            m_ScaleFactor = GID.m_ScaleFactor;
            m_UnitScaleFactor = GID.m_UnitScaleFactor;
            m_UnitOffset = GID.m_UnitOffset;
            m_Database = GID.m_Database;
            m_Encoding = new List<byte>(GID.m_Encoding.Count);
            for (int i = 0; i < GID.m_Encoding.Count; i++)
            {
                m_Encoding.Add(GID.m_Encoding[i]);
            }
        }

        /// <summary>
        /// Returns the stored list itself, unlike Substructure, which returns a fresh copy.
        /// </summary>
        public List<byte> Encoding
        {
            get
            {
                return m_Encoding;
            }
        }

        /// <summary>
        /// Copies the given bytes before validating, so later changes to the caller's list have no
        /// effect here; re-running validation also refreshes the factors from the database.
        /// </summary>
        public void SetEncoding(List<byte> Encoding)
        {
            m_Encoding = new List<byte>(Encoding);

            ValidityCheck(this, true);
        }

        // Data decoding fields.
        /// <summary>
        /// Represents the version of the field encoding.
        /// </summary>
        public byte Version
        {
            get
            {
                // An empty encoding reports 0x02.
                return (byte)((m_Encoding.Count > 0) ? (m_Encoding[0]) : 0x02);
            }
        }

        /// <summary>
        /// Represents the order the data bytes are constructed.
        /// </summary>
        public GIDDataOrder DataOrder
        {
            get
            {
                // The masked value is cast without shifting, so the 0x18 bits stay in place.
                return (GIDDataOrder)((m_Encoding.Count > 1) ? (m_Encoding[1] & 0x18) : 0); // Bits 4-3: Data Order
            }
        }

        public byte DataCharacteristics
        {
            get
            {
                // Returns the whole byte, data-order bits included, and GetRawData writes it back
                // unchanged.
                return (byte)((m_Encoding.Count > 1) ? (m_Encoding[1]) : 0); // Bits 8-7 are not used
            }
        }

        /// <summary>
        /// Gets the length of the data in bits
        /// </summary>
        public UInt16 DataLength
        {
            get
            {
                // Byte 2 is the high byte: 0x00 then 0x10 gives 16 bits. Fewer than four bytes
                // yields 0.
                UInt16 Length = 0;
                if (m_Encoding.Count > 3)
                {
                     Length = (UInt16)((m_Encoding[2] << 8) + m_Encoding[3]);
                }
                return Length ;
            }
        }

        /// <summary>
        /// Gets the total length of the encoding, including the header.
        /// </summary>
        public int EncodingLength
        {
            get
            {
                // Counts header and substructure together, so a well-formed encoding has
                // SubstructureLength + 6 bytes.
                return m_Encoding.Count;
            }
        }

        /// <summary>
        /// Gets th data type of the data.
        /// </summary>
        public GIDDataTypes DataType
        {
            get
            {
                // A missing byte reports GID_ENCODING_NONE, which Numeric does not accept.
                return (m_Encoding.Count > 4) ? (GIDDataTypes)m_Encoding[4] : GIDDataTypes.GID_ENCODING_NONE;
            }
        }

        /// <summary>
        /// Gets the number of bytes forming the substructure.
        /// </summary>
        public byte SubstructureLength
        {
            get
            {
                // The declared count; ValidityCheck compares it with the bytes actually present
                // after the header.
                return (byte)((m_Encoding.Count > 5) ? (m_Encoding[5]) : 0);
            }
        }

        /// <summary>
        /// Gets substructure of the encoding.
        /// </summary>
        public List<byte> Substructure
        {
            get
            {
                // Each access builds a new list, so callers may modify the result; properties that
                // index it repeatedly rebuild it each time.
                if (m_Encoding.Count > 6)
                {
                    return new List<byte>(m_Encoding.GetRange(6, m_Encoding.Count - 6));
                }
                return new List<byte>();
            }
        }

        public bool Numeric
        {
            get
            {
                // These seven types get scaling, offset and database lookups; any other type
                // decodes to 0 and encodes to an empty list.
                bool IsNumeric = false;
                switch (DataType)
                {
                    case GIDDataTypes.GID_ENCODING_UNSIGNED:
                    case GIDDataTypes.GID_ENCODING_UNSIGNED_OFFSET:
                    case GIDDataTypes.GID_ENCODING_SIGNED:
                    case GIDDataTypes.GID_ENCODING_UNSIGNED_OVERRIDE:
                    case GIDDataTypes.GID_ENCODING_SIGNED_OVERRIDE:
                    case GIDDataTypes.GID_ENCODING_UNSIGNED_RADIX:
                    case GIDDataTypes.GID_ENCODING_SIGNED_RADIX:
                        {
                            IsNumeric = true;
                            break;
                        }
                    default:
                        break;
                }
                return IsNumeric;
            }
        }

        public bool Signed
        {
            get
            {
                // Only these three types are sign-extended in DecodeValue.
                bool IsSigned = false;
                switch (DataType)
                {
                    case GIDDataTypes.GID_ENCODING_SIGNED:
                    case GIDDataTypes.GID_ENCODING_SIGNED_OVERRIDE:
                    case GIDDataTypes.GID_ENCODING_SIGNED_RADIX:
                        {
                            IsSigned = true;
                            break;
                        }
                    default:
                        break;
                }
                return IsSigned;
            }
        }

        public bool HasOffset
        {
            get
            {
                bool Has_Offset = false;
                // Requires the offset type and at least four substructure bytes: scaling index,
                // unit index, sign byte and one offset byte.
                if ((DataType == GIDDataTypes.GID_ENCODING_UNSIGNED_OFFSET) && (Substructure.Count > 3))
                {
                    Has_Offset = true;
                }
                return Has_Offset;
            }
        }

        /// <summary>
        /// Gets the scaling index attached to the encoding.
        /// </summary>
        public byte ScalingIndex
        {
            get
            {
                byte ScalingIndex = 0;
                // Non-numeric encodings, or ones with no substructure, report index 0.
                if (Numeric && (SubstructureLength > 0))
                {
                    ScalingIndex = Substructure[0];
                }
                return ScalingIndex;
            }
        }

        /// <summary>
        /// Gets the unit index attached to the encoding.
        /// </summary>
        public byte UnitIndex
        {
            get
            {
                byte UnitIndex = 0;
                // Index 0 is returned when the second substructure byte is absent.
                if (Numeric && (SubstructureLength > 1))
                {
                    UnitIndex = Substructure[1];
                }
                return UnitIndex;
            }
        }

        /// <summary>
        /// Gets the offset attached to the encoding.
        /// </summary>
        public int Offset
        {
            get
            {
                int Offset = 0;
                // The -1 default does no harm when no offset applies, since 0 times -1 is 0.
                int Multiplier = -1;
                if (Numeric && HasOffset)
                {
                    if ((Substructure[2] & 0x80) == 0) // If the MSB of the offset is 0, then we have a positive offset
                    {
                        Multiplier = 1;
                    }
                    // Bytes 3 and up hold the offset, most significant first; for example bytes
                    // 0x01, 0x02 give 258, and with byte 2 at 0x80 the result is -258.
                    for (int i = 3; i < SubstructureLength; i++)
                    {
                        Offset = (Offset << 8) + Substructure[i];
                    }
                }
                return Offset * Multiplier;
            }
        }

        /// <summary>
        /// Performs the decoding of the number.
        /// </summary>
        public double Decode(List<byte> EncodedValue)
        {
            // The offset is added before scaling. Example: raw 100, Offset -40 and scale factor
            // 0.5 give (100 - 40) * 0.5 = 30.
            double Decoded_Value = 0;
            if (Numeric)
            {
                Decoded_Value = DecodeValue(EncodedValue);

                Decoded_Value = (Decoded_Value + (Offset)) * m_ScaleFactor; // Apply offset and scaling to the value.
            }
            return Decoded_Value;
        }

        /// <summary>
        /// Performs the encoding of the number.
        /// </summary>
        public List<byte> Encode(double Value)
        {
            List<byte> EncodedValue = new List<byte>();
            if (Numeric)
            {
                // Reverses Decode: 30 / 0.5 - (-40) = 100. A scale factor of 0 or less, including
                // one never loaded, encodes as 0 rather than dividing by it.
                if (m_ScaleFactor > 0)
                {
                    EncodedValue = EncodeValue((Value / m_ScaleFactor) - Offset);
                }
                else
                {
                    EncodedValue = EncodeValue(0);
                }
            }
            return EncodedValue;
        }

        /// <summary>
        /// Decodes data based on the encoding.
        /// </summary>
        private double DecodeValue(List<byte> EncodedValue)
        {
            // Assembles the bytes into an unsigned 32-bit value in the order set by DataOrder,
            // then sign-extends if the type is signed. A byte count other than ceil(DataLength/8)
            // returns 0.
            double DecodedValue = 0;
            UInt32 RawValue = 0;

            int RequiredByteCount = (int)Math.Ceiling((double)DataLength / 8);
            if (EncodedValue.Count == RequiredByteCount)
            {
                // In GID_DATA_LMSB order the first byte is least significant, so 0x34, 0x12 gives
                // 0x1234; otherwise 0x12, 0x34 gives 0x1234.
                if (DataOrder == GIDDataOrder.GID_DATA_LMSB)
                {
                    for (int i = RequiredByteCount-1; i >= 0; i--)
                    {
                        RawValue <<= 8;
                        RawValue |= EncodedValue[i];
                    }
                }
                else
                {
                    for (int i = 0; i < RequiredByteCount; i++)
                    {
                        RawValue <<= 8;
                        RawValue |= EncodedValue[i];
                    }
                }

                // Sign extension uses only the byte count, not the exact bit length. For a signed
                // value of more than four bytes, the result stays 0.
                if (Signed)
                {
                    switch(RequiredByteCount)
                    {
                        // Example: one byte 0xFE is -2 as signed, 254 as unsigned.
                        case 1:
                            {
                                DecodedValue = (sbyte)RawValue;
                                break;
                            }
                        case 2:
                            {
                                DecodedValue = (Int16)RawValue;
                                break;
                            }
                        case 3:
                            {
                                // Shifting left 8 puts bit 23 in the sign bit, and the arithmetic
                                // shift right brings it back with the sign copied, so 0xFFFFFE
                                // becomes -2.
                                DecodedValue = ((Int32)(RawValue << 8)) >> 8;
                                break;
                            }
                        case 4:
                            {
                                DecodedValue = (Int32)RawValue;
                                break;
                            }
                        default:
                            {
                                break;
                            }
                    }
                }
                else
                {
                    DecodedValue = RawValue;
                }
            }
            return DecodedValue;
        }

        /// <summary>
        /// Encodes data based on the required encoding.
        /// </summary>
        private List<byte> EncodeValue(double Value)
        {
            // The cast truncates toward zero, so 2.9 encodes as 2 and -2.9 as -2.
            Int32 IntValue = (Int32)Value;
            int RequiredByteCount = (int)Math.Ceiling(DataLength / 8d);
            List<byte> EncodedValue = new List<byte>(RequiredByteCount);

            // LMSB appends the least significant byte first; the other order inserts each byte at
            // the front, leaving the most significant first, so 0x1234 over two bytes gives 34 12
            // or 12 34. The arithmetic shift fills negative values with 0xFF bytes, so -2 in three
            // bytes is FE FF FF or FF FF FE.
            if (DataOrder == GIDDataOrder.GID_DATA_LMSB)
            {
                for (int i = 0; i < RequiredByteCount; i++)
                {
                    EncodedValue.Add((byte)IntValue);
                    IntValue >>= 8;
                }
            }
            else
            {
                for (int i = RequiredByteCount - 1; i >= 0; i--)
                {
                    EncodedValue.Insert(0, (byte)IntValue);
                    IntValue >>= 8;
                }
            }
            return EncodedValue;
        }

        public virtual List<byte> GetRawData()
        {
            // Rebuilds the layout from the properties rather than returning the stored list; CGID
            // overrides this to put its identifier in front.
            List<byte> RawData = new List<byte>();

            RawData.Add(Version);
            RawData.Add(DataCharacteristics);
            RawData.AddRange(CConversions.UInt16ToList(DataLength, true)); // Reverse due to little endian, DataLength
            RawData.Add((byte)DataType);
            RawData.Add(SubstructureLength);
            RawData.AddRange(Substructure);

            return RawData;
        }

        public override string ToString()
        {
            // Because GetRawData is virtual, a derived instance's extra bytes also appear in this
            // text.
            return HelperFunctions.ByteListToHexString(GetRawData());
        }
    }
}
