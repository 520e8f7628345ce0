/*
 * Holds one dependent-variable block: a base GID that knows how to encode and decode one value,
 * plus a fixed number of data points. SetEncodedData decodes raw bytes into the points, and
 * SetDecodedData replaces them directly. GetRawData writes the block back out as the block ID, the
 * GID's raw bytes, the count, then each point encoded by the GID. The GID is created with the
 * plugin's shared database object, so that object must be registered before construction.
 */
namespace BDTManager
{
    using System;
    using System.Collections.Generic;

    using ECMPlugin.Views.Interfaces;
    using Common;
    using Common.DataType;
    using Common.Static.Managers;

    public class CDependentVarBlock
    {
        /// <summary>
        /// This constant is the first two bytes of every block produced by GetRawData.
        /// </summary>
        private const ushort m_BLOCKID = 0x4220;

        CGID m_BaseGID;
        List<double> m_DataPoints;

        /// <summary>
        /// Byte 0 - 1
        /// </summary>
        /// Number of Data Blocks
        private ushort m_NumberCount;

        /// <summary>
        /// NumberCount
        /// </summary>
        public ushort NumberCount
        {
            get
            {
                return this.m_NumberCount;
            }
        }

        public ushort BlockID
        {
            get
            {
                return CDependentVarBlock.m_BLOCKID;
            }
        }

        public CGID BaseGID
        {
            get
            {
                return this.m_BaseGID;
            }
        }

        public List<double> DataPoints
        {
            get
            {
                return this.m_DataPoints;
            }
        }


        // *************************************************************************
        // *** Public Methods
        // *************************************************************************
        #region Public Methods
        public CDependentVarBlock(uint GIDID, List<byte> Encoding, ushort NumberCount)
        {
            this.m_DataPoints = new List<double>((int)NumberCount);
            this.m_NumberCount = NumberCount;
            this.m_BaseGID = new CGID(GIDID, Encoding, Common.Static.Managers.Manager<ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1, BDTManager.CBDTPluginManager>.ManagedObject);
        }

        public void SetEncodedData(List<Byte> Data)
        {
            // The data must be exactly one GID value per point. For example, with a DataLength of
            // 2 and a NumberCount of 3, only 6 bytes are accepted.
            if (Data.Count != this.m_BaseGID.DataLength * this.m_NumberCount)
            {
                throw (new Exception("SetData - Data length does not match the GID data length and number count."));
            }

            // The points are rebuilt from scratch on each call, so earlier values are discarded.
            this.m_DataPoints = new List<double>((int)NumberCount);
            for (int Counter = 0; Counter < this.m_NumberCount; Counter++)
            {
                this.m_DataPoints.Add(this.m_BaseGID.Decode(Data));
                // Each decoded value's bytes are removed from the front of the caller's list, so
                // Decode always sees the next value first. The caller's list is empty afterwards.
                Data.RemoveRange(0, (int)this.m_BaseGID.DataLength); 
            }
        }

        public void SetDecodedData(List<double> Data)
        {
            if (Data.Count != this.m_NumberCount)
            {
                throw (new Exception("SetDecodedData - Data count does not match expected count."));
            }

            // The points are copied into a new list, so later changes to the caller's list do not
            // affect this block.
            this.m_DataPoints = new List<double>(Data);
        }

        public List<Byte> GetRawData()
        {
            List<byte> ReturnValue = new List<byte>();

            // Layout: block ID, GID raw data, the count, then each encoded value.
            ReturnValue.AddRange(Common.CConversions.UInt16ToList(m_BLOCKID, true));
            ReturnValue.AddRange(this.m_BaseGID.GetRawData());
            ReturnValue.AddRange(Common.CConversions.UInt16ToList(this.m_NumberCount, true));
            // This loop reads NumberCount points, so data must have been set first. Right after
            // construction the point list is empty and this index would fail.
            for (int Counter = 0; Counter < this.NumberCount; Counter++)
            {
                ReturnValue.AddRange(this.m_BaseGID.Encode(this.m_DataPoints[Counter]));
            }

            return ReturnValue;
        }

        public bool GetUnitScalingAndOffset(int Index, out double ScaleFactor, out double Offset)
        {
            ScaleFactor = 0.0;
            Offset = 0.0;
            return true;
        }

        public bool GetScaleFactor(int Index, out double ScaleFactor)
        {
            ScaleFactor = 0.0;
            return true;
        }

        public override string ToString()
        {
            return "1) Data Count: " + this.m_NumberCount.ToString().Trim();
        }

        #endregion
    }
}
