/*
 * Serializes a histogram description into a flat byte list. The abstract base lets callers read
 * any subfile block's IDs, security levels, child count and data types without knowing its layout.
 * The histogram subclass writes a fixed 19-byte header, then the raw bytes of each independent
 * variable block, then those of each dependent one, in list order. Because BlockSize serializes
 * every child to measure it, GetRawData serializes each child twice per call.
 */
using System.Collections.Generic;
using System.IO;
using System;

using Common;
using Common.Enums;

namespace BDTManager
{
    public abstract class CBDTSubFile
    {
        /// <summary>
        /// Each subclass returns its complete block, header included, as a new list.
        /// </summary>
        public abstract List<byte> GetRawData();
        public override string ToString()
        {
            return "File Type: " + BlockID.ToString("X2").Trim() + ") Record ID: " + RecordID.ToString("X2").Trim();
        }

        public abstract ushort BlockID { get; }
        public abstract ushort RecordVersionID { get; }
        public abstract uint RecordID { get; set; }
        public abstract Security ReadSecurity { get; set; }
        public abstract Security WriteSecurity { get; set; }

        public abstract ushort DataVersionID { get; }
        public abstract byte SubfileCount { get; }
        public abstract List<BDTDataTypes> DataTypes { get; }
    }

    public class CHistogramBlock : CBDTSubFile
    {
        /// <summary>
        /// Static, so every histogram block shares this one block ID.
        /// </summary>
        private static ushort m_BLOCKID = 0xC180;

        public CHistogramBlock(uint HistogramID, Security ClearSecurity, Security ReadSecurity, Security WriteSecurity, HistogramViewability Viewability, HistogramType Type, ushort Description)
        {
            this.m_HistogramID = HistogramID;
            this.m_ClearSecurity = ClearSecurity;
            this.m_ReadSecurity = ReadSecurity;
            this.m_WriteSecurity = WriteSecurity;
            this.m_Viewability = Viewability;
            this.m_Type = Type;
            this.m_Description = Description;
            this.m_Independents = new List<CIndependentVarBlock>();
            this.m_Dependents = new List<CDependentVarBlock>();
        }
        /// <summary>
        /// Starts an empty histogram with ID 0 and no security, so that BlockSize is the bare
        /// 19-byte header.
        /// </summary>
        public CHistogramBlock()
        {
            this.m_HistogramID = 0;
            this.m_ClearSecurity = Security.None;
            this.m_ReadSecurity = Security.None;
            this.m_WriteSecurity = Security.None;
            this.m_Viewability = HistogramViewability.NotViewable;
            this.m_Type = HistogramType.Generic;
            this.m_Description = 0;
            this.m_Independents = new List<CIndependentVarBlock>();
            this.m_Dependents = new List<CDependentVarBlock>();
        }
        /// <summary>
        /// The field order and widths here must stay in step with the constant 19 in BlockSize and
        /// with each child's own layout.
        /// </summary>
        public override List<byte> GetRawData()
        {
            List<byte> ListData = new List<byte>();

            ListData.AddRange(CConversions.UInt16ToList(m_BLOCKID, true));
            ListData.AddRange(CConversions.UInt16ToList(m_VersionID, true));
            ListData.AddRange(CConversions.UInt32ToList(m_HistogramID, true));
            // BlockSize counts the whole block, including these first bytes, and is truncated to
            // 16 bits when written.
            ListData.AddRange(CConversions.UInt16ToList((ushort)BlockSize, true));
            // Packs three security levels into one word: clear in the high byte, read in bits 4-7,
            // write in bits 0-3. For example, clear 1, read 2 and write 3 give 0x0123. Read and
            // write values must fit in four bits to keep their fields apart.
            ListData.AddRange(CConversions.UInt16ToList((ushort)((ushort)m_ClearSecurity << 8 | (ushort)m_ReadSecurity << 4 | (ushort)m_WriteSecurity), true));
            ListData.AddRange(CConversions.ByteToList((byte)m_Viewability));
            ListData.AddRange(CConversions.ByteToList((byte)m_Type));
            ListData.AddRange(CConversions.UInt16ToList(m_Description, true));
            ListData.AddRange(CConversions.ByteToList((byte)m_Independents.Count));
            ListData.AddRange(CConversions.ByteToList((byte)m_Dependents.Count));
            ListData.AddRange(CConversions.ByteToList((byte)(m_Independents.Count + m_Dependents.Count)));
            for (int Position = 0; Position < m_Independents.Count; Position++)
            {
                ListData.AddRange(m_Independents[Position].GetRawData());
            }
            for (int Position = 0; Position < m_Dependents.Count; Position++)
            {
                ListData.AddRange(m_Dependents[Position].GetRawData());
            }
            return ListData;
        }


        public override ushort BlockID { get { return m_BLOCKID; } }
        public override ushort RecordVersionID { get { return m_VersionID; } }
        /// <summary>
        /// Stays fixed at 1, unlike RecordVersionID, which comes from m_VersionID (3).
        /// </summary>
        public override ushort DataVersionID { get { return 0x1; } }
        public override uint RecordID { get { return m_HistogramID; } set { m_HistogramID = value; } }
        public int BlockSize
        {
            get
            {
                // The header is 2+2+4+2+2+1+1+2+1+1+1 = 19 bytes. A histogram with no child blocks
                // therefore reports 19.
                int Size = 19;
                for (int Position = 0; Position < m_Independents.Count; Position++)
                {
                    Size += m_Independents[Position].GetRawData().Count;
                }
                for (int Position = 0; Position < m_Dependents.Count; Position++)
                {
                    Size += m_Dependents[Position].GetRawData().Count;
                }
                return Size;
            }
        }
        public Security ClearSecurity { get { return m_ClearSecurity; } set { m_ClearSecurity = value; } }
        public override Security ReadSecurity { get { return m_ReadSecurity; } set { m_ReadSecurity = value; } }
        public override Security WriteSecurity { get { return m_WriteSecurity; } set { m_WriteSecurity = value; } }
        public HistogramViewability Viewability { get { return m_Viewability; } set { m_Viewability = value; } }
        public HistogramType Type { get { return m_Type; } set { m_Type = value; } }
        public ushort Description { get { return m_Description; } set { m_Description = value; } }
        /// <summary>
        /// Replacing either list changes what GetRawData, BlockSize and SubfileCount see on their
        /// next call.
        /// </summary>
        public List<CIndependentVarBlock> Independents { get { return m_Independents; } set { m_Independents = value; } }
        public List<CDependentVarBlock> Dependents { get { return m_Dependents; } set { m_Dependents = value; } }
        public override byte SubfileCount { get { return (byte)(m_Independents.Count + m_Dependents.Count); } }

        public override List<BDTDataTypes> DataTypes
        {
            get
            {
                // Each call builds a new list, so changes made by the caller are not kept.
                List<BDTDataTypes> TypesList = new List<BDTDataTypes>();
                TypesList.Add(BDTDataTypes.HistogramClear);
                return TypesList;
            }
        }

        private ushort m_VersionID = 3;
        private uint m_HistogramID;
        private Security m_ClearSecurity;
        private Security m_ReadSecurity;
        private Security m_WriteSecurity;
        private HistogramViewability m_Viewability;
        private HistogramType m_Type;
        private ushort m_Description;
        private List<CIndependentVarBlock> m_Independents;
        private List<CDependentVarBlock> m_Dependents;
    }
}
