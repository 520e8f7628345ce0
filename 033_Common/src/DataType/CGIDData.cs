/*
 * Holds the raw bytes of one value cut from a larger byte list, together with the CGID whose
 * encoding describes them. TryGetGIDData is the public way to build one: it takes
 * ceil(DataLength/8) bytes at Index, and Decode hands those bytes to the CGID's numeric decoding.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using UnversionedData.Functions;

namespace Common.DataType
{
    public class CGIDData
    {
        private List<byte> m_GIDData;
        private CGID m_GID;

        public static bool TryGetGIDData(List<byte> ByteList, int Index, CGID GID, out CGIDData GIDData)
        {
            bool Success = false;
            int DataSize = (int)Math.Ceiling((double)GID.DataLength / 8);
            GIDData = null;
            // Example: DataLength 12 gives 2 bytes, so at Index 5 the list needs at least 7
            // entries.
            if ((Index + (DataSize - 1)) < ByteList.Count)
            {
                GIDData = new CGIDData( ByteList.GetRange(Index, DataSize), GID );
                Success = true;
            }
            return Success;
        }

        public CGIDData(CGIDData ToCopy)
        {
            m_GIDData = new List<byte>(ToCopy.m_GIDData);
            m_GID = new CGID(ToCopy.m_GID);
        }

        protected CGIDData(List<byte> GIDData, CGID GID)
        {
            m_GIDData = GIDData;
            m_GID = GID;
        }

        public void Decode(out double Value)
        {
            Value = m_GID.Decode(m_GIDData);
        }

        public void Decode(out string Value)
        {
            throw new NotImplementedException("Decode(string) is not implemented.");
        }

        public List<byte> GetAllData()
        {
            return new List<byte>(m_GIDData);
        }
    }
}
