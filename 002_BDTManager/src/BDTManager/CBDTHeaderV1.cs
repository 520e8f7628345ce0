/*
 * Builds the version-1 header record of a BDT file and serializes it together with its subfiles.
 * GetRawData writes the fixed fields, then the data types gathered from all subfiles by
 * DataRepresentation, the subfile count, and finally each subfile's own raw bytes in list order.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace BDTManager
{
    public class CBDTHeaderV1
    {
        #region Attributes
	    /// <summary>
	    /// Block ID that every serialized header starts with.
	    /// </summary>
	    private static readonly ushort m_BLOCKID = (ushort)0xb100;
        private List<CBDTSubFile> m_Subfiles;
        #endregion Attributes

        #region Construction
        public CBDTHeaderV1()
            : base()
        {
            m_Subfiles = new List<CBDTSubFile>();
        }
        #endregion Construction

        #region Serialization
        /// <summary>
        /// Layout: BlockID, Version and Reserved as 16-bit words, FileContents widened to 32 bits,
        /// a one-byte type count, the type bytes, the 32-bit subfile count, then each subfile's
        /// GetRawData. Because the properties are virtual, a derived header can change the fixed
        /// values while keeping this order.
        /// </summary>
        public virtual List<byte> GetRawData()
        {
            List<byte> RetValue = new List<byte>();
            // Read once, because the property builds a new list on every access.
            List<Common.Enums.BDTDataTypes> DataTypes = this.DataRepresentation;

            RetValue.AddRange(Common.CConversions.UInt16ToList(BlockID,true));
            RetValue.AddRange(Common.CConversions.UInt16ToList(Version, true));
            RetValue.AddRange(Common.CConversions.UInt16ToList(Reserved, true));
            RetValue.AddRange(Common.CConversions.UInt32ToList((uint)FileContents, true));

            RetValue.Add((byte)DataTypes.Count);
            for (int i = 0; i < DataTypes.Count; i++)
            {
                RetValue.Add((byte)DataTypes[i]);
            }

            RetValue.AddRange(Common.CConversions.UInt32ToList(SubfileCount, true));

            for (int i = 0; i < m_Subfiles.Count; i++)
            {
                RetValue.AddRange(m_Subfiles[i].GetRawData());
            }

            return RetValue;
        }
        #endregion Serialization

        #region Properties
        public ushort BlockID
        {
            get { return m_BLOCKID; }
        }
        public virtual ushort Version
        {
            get { return (ushort)1; }
        }
        public virtual ushort Reserved
        {
            get { return 0xffff; }
        }
        public virtual ushort FileContents
        {
            get { return (ushort)0; }
        }
        /// <summary>
        /// Merges every subfile's DataTypes in first-seen order, drops repeats by their integer
        /// value and skips subfiles whose list is null: [1, 2] and [2, 3] give [1, 2, 3].
        /// </summary>
        public virtual List<Common.Enums.BDTDataTypes> DataRepresentation
        {
            get
            {
                List<Common.Enums.BDTDataTypes> RetValue = new List<Common.Enums.BDTDataTypes>();
                List<Common.Enums.BDTDataTypes> temp;
                Hashtable pairs = new Hashtable();

                for (int i = 0; i < m_Subfiles.Count; i++)
                {
                    temp = m_Subfiles[i].DataTypes;
                    if (temp != null)
                    {
                        for (int x = 0; x < temp.Count; x++)
                        {
                            if (!pairs.Contains((int)temp[x]))
                            {
                                pairs.Add((int)temp[x], (int)temp[x]);
                                RetValue.Add(temp[x]);
                            }
                        }
                    }
                }

                return RetValue;
            }
        }

        public uint SubfileCount
        {
            get { return (uint)m_Subfiles.Count; }
        }

        /// <summary>
        /// Setting this replaces the list outright, so SubfileCount, DataRepresentation and
        /// GetRawData all follow the new list.
        /// </summary>
        public List<CBDTSubFile> Subfiles
        {
            set { m_Subfiles = value; }
            get { return m_Subfiles; }
        }
        #endregion Properties
    }
}
