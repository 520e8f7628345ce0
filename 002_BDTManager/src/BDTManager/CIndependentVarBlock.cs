/*
 * Describes one dimension of a histogram, the bucket boundaries along one axis, and converts it to
 * and from bytes through a CGID that sets how each value is encoded. A fixed width dimension keeps
 * only a minimum and a bucket width and builds its points from them, while the variable types keep
 * every point. SetEncodedData and SetDecodedData fill the points, and GetRawData writes the block:
 * block ID, GID data, type, bucket count, an over/under byte for the width types, and then the
 * values. DataCount connects the bucket count to the number of points that both directions expect.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using UnversionedData;
using Common;
using Common.DataType;
using Common.Static.Managers;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using UnversionedData.BDT;

namespace BDTManager
{
    public class CIndependentVarBlock
    {
        /// <summary>
        /// Written first in every block made by GetRawData.
        /// </summary>
        private static readonly ushort m_BLOCKID = 0x4120;

        private byte m_DimensionID;
        private CGID m_BaseGID;
        private DimensionType m_Type;
        private OverUnderFlow m_OverUnder;
        private double m_MinimumValue;
        private double m_BucketWidth;
        private byte m_BucketCount;
        private List<double> m_DataPoints;

        /// <summary>
        /// The GID is built through the plugin's database interface; the over/under setting starts
        /// as BothDisabled and the point list starts empty until data is set.
        /// </summary>
        public CIndependentVarBlock(byte DimensionID, uint GIDID, List<byte> Encoding, DimensionType Type, byte BucketCount)
        {
            m_DimensionID = DimensionID;
            m_BaseGID = new CGID(GIDID, Encoding, Manager<IPluginDatabaseInterfaceV1, CBDTPluginManager>.ManagedObject);
            m_Type = Type;
            m_OverUnder = OverUnderFlow.BothDisabled;
            m_DataPoints = new List<double>();
            m_BucketCount = BucketCount;
        }

        public bool GetUnitScalingAndOffset(int Index, out double ScaleFactor, out double Offset)
        {
            ScaleFactor = 0.0f;
            Offset = 0.0f;

            return true;
        }

        public bool GetScaleFactor(int Index, out double ScaleFactor)
        {
            ScaleFactor = 0.0f;

            return true;
        }

        public void SetEncodedData(List<byte> Data)
        {
            // A fixed width block holds exactly two values, the minimum and the width: with a
            // DataLength of 2 it must be 4 bytes long.
            if ((Data.Count != m_BaseGID.DataLength * 2) && (m_Type == DimensionType.FixedWidth))
                throw new Exception("SetEncodedData - Data length for a fixed width histogram must equal the GID data length times two.");

            // Other types need one value per point: VariableWidth with 3 buckets has 4 points, so
            // with a DataLength of 2 it needs 8 bytes.
            if ((Data.Count != m_BaseGID.DataLength * DataCount) && (m_Type != DimensionType.FixedWidth))
                throw new Exception("SetEncodedData - Data length does not match the GID data length and bucket count.");

            m_DataPoints = new List<double>(DataCount);

            if ((m_Type == DimensionType.VariablePoint) || (m_Type == DimensionType.VariableWidth))
            {
                // Parse out data and combine it to get the bucket points
                for (int iIdx = 0; iIdx < DataCount; iIdx++)
                {
                    // Decode reads from the front of Data, and RemoveRange drops those bytes, so
                    // the caller's list is emptied by the time the loop ends.
                    m_DataPoints.Add(m_BaseGID.Decode(Data));
                    Data.RemoveRange(0, (int)m_BaseGID.DataLength);
                }
            }
            else
            {
                // Here only the minimum's bytes are removed, so the width's bytes are still in the
                // caller's list afterwards.
                m_MinimumValue = m_BaseGID.Decode(Data);
                Data.RemoveRange(0, (int)m_BaseGID.DataLength);
                m_BucketWidth = m_BaseGID.Decode(Data);

                double dMinimumValue = m_MinimumValue;

                // With a minimum of 10, a width of 5 and 3 buckets (4 points), the points are 10,
                // 15, 20 and 25.
                for (int iIdx = 0; iIdx < DataCount; iIdx++)
                {
                    m_DataPoints.Add(dMinimumValue);
                    dMinimumValue += m_BucketWidth;
                }
            }
        }

        public void SetDecodedData(List<double> Data)
        {
            if (Data.Count != DataCount)
                throw new Exception("SetDecodedData - Data count does not match expected count.");

            // A new list is made from Data, so later changes to the argument's list do not touch
            // the stored points.
            m_DataPoints = new List<double>(Data);
        }

        public List<byte> GetRawData()
        {
            List<byte> RawData = new List<byte>();

            // Block ID
            RawData.AddRange(CConversions.UInt16ToList(m_BLOCKID, true));
            // Set GID ID and encoding information
            RawData.AddRange(m_BaseGID.GetRawData());
            // Set Type
            RawData.Add((byte)m_Type);
            // Set Bucket Count
            RawData.Add(BucketCount);
            // Only the width types carry an over/under byte; VariablePoint goes straight from
            // bucket count to the values.
            if ((m_Type == DimensionType.FixedWidth) || (m_Type == DimensionType.VariableWidth))
                RawData.Add((byte)m_OverUnder);

            // Fixed width writes just the minimum and the width, so DataPoints is not written out
            // for that type.
            if(m_Type == DimensionType.FixedWidth)
            {
                RawData.AddRange(m_BaseGID.Encode(m_MinimumValue));
                RawData.AddRange(m_BaseGID.Encode(m_BucketWidth));
            }
            else
            {
                // Write all the bucket values
                for (int iIdx = 0; iIdx < DataCount; iIdx++)
                {
                    RawData.AddRange(m_BaseGID.Encode(m_DataPoints[iIdx]));
                }
            }
            
            return RawData;
        }

        public override string ToString()
        {
            // For example "2) Bucket Count: 8  (FixedWidth)".
            return m_DimensionID.ToString().Trim() + ") Bucket Count: " + m_BucketCount.ToString().Trim() + "  (" + m_Type.ToString() + ")";
        }

        public ushort BlockID
        {
            get { return m_BLOCKID; }
        }

        public OverUnderFlow OverUnder
        {
            set { m_OverUnder = value; }
            get { return m_OverUnder; }
        }

        public double MinimumValue
        {
            set { m_MinimumValue = value; }
            get { return m_MinimumValue; }
        }

        public double BucketWidth
        {
            set { m_BucketWidth = value; }
            get { return m_BucketWidth; }
        }

        public byte BucketCount
        {
            set { m_BucketCount = value; }
            get { return m_BucketCount; }
        }

        public int DataCount
        {
            get
            {
                // If it's a fixed width histogram, the number of points = bucket count + 1
                // Otherwise they are the same
                byte DataCount = 0;
                // The width types have one more boundary than buckets; the byte local wraps, so
                // 255 buckets give 0.
                if ((m_Type == DimensionType.FixedWidth) || (m_Type == DimensionType.VariableWidth))
                    DataCount = (byte)(m_BucketCount + 1);
                else
                    DataCount = m_BucketCount;
                
                return DataCount;
            }
        }

        public DimensionType Type
        {
            get { return m_Type; }
        }

        public byte DimensionID
        {
            set { m_DimensionID = value; }
            get { return m_DimensionID; }
        }

        public CGID BaseGID
        {
            get { return m_BaseGID; }
        }

        public List<double> DataPoints
        {
            get { return m_DataPoints; }
        }
    }

    /// <summary>
    /// The numeric value is written as the type byte in GetRawData; there is no member with the
    /// value 2.
    /// </summary>
    public enum DimensionType
    {
        FixedWidth = 0,
        VariableWidth = 1,
        VariablePoint = 3
    }

    /// <summary>
    /// BothEnabled is 5, the bits of OverflowEnabled (1) and UnderflowEnabled (4) combined; the
    /// value is written as a raw byte.
    /// </summary>
    public enum OverUnderFlow
    {
        BothDisabled = 0,
        OverflowEnabled = 1,
        UnderflowEnabled = 4,
        BothEnabled = 5
    }
}
