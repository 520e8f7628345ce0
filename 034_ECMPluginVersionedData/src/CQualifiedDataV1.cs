/*
 * Pairs a byte payload, held as CByteDataV1, with a QualifiedDataType tag. The payload comes from
 * a byte list or from a string passed through HexStringToByteList, and copies go through the copy
 * constructor into the interface overload of Copy.
 */
using System;
using System.Collections.Generic;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    [Serializable]
    public class CQualifiedDataV1 : IQualifiedDataV1, VersionedDataInterfaceV1<IQualifiedDataV1>
    {
        public CQualifiedDataV1(List<byte> Data, QualifiedDataType DataType)
        {
            m_Data = new CByteDataV1(Data);
            m_DataType = DataType;
        }

        public CQualifiedDataV1(string Data, QualifiedDataType DataType)
        {
            m_Data = new CByteDataV1(UnversionedData.Functions.HelperFunctions.HexStringToByteList(Data));
            m_DataType = DataType;
        }

        public CQualifiedDataV1(CQualifiedDataV1 ToCopy)
        {
            Copy(ToCopy);
        }

        public void Copy(out IQualifiedDataV1 V1Obj)
        {
            V1Obj = new CQualifiedDataV1(this);
        }

        /// <summary>
        /// Builds a new CByteDataV1 from the source's Data instead of reusing the source's wrapper
        /// object; a null V1Obj throws a NullReferenceException.
        /// </summary>
        public void Copy(IQualifiedDataV1 V1Obj)
        {
            m_Data = new CByteDataV1(V1Obj.Data);
            m_DataType = V1Obj.DataType;
        }

        public IByteDataV1 Data
        {
            get
            {
                return m_Data;
            }
            // Unlike Copy, the setter stores the given object itself, so the caller's reference
            // and this instance share it.
            set
            {
                m_Data = value;
            }
        }

        public QualifiedDataType DataType
        {
            get
            {
                return m_DataType;
            }
            set
            {
                m_DataType = value;
            }
        }

        #region Data Field

        private IByteDataV1 m_Data;
        private QualifiedDataType m_DataType;

        #endregion

    } // class CQualifiedDataV1
} // namespace ECMPlugin.VersionedData
