/*
 * Pairs a 32-bit identifier with a validated data encoding inherited from CGIDEncoding, and
 * serializes both: the four identifier bytes come first, then the base encoding's header and
 * substructure, and ToString renders that same sequence as hex.
 */
using System.Collections.Generic;
using System.Text;
using UnversionedData.Functions;

namespace Common.DataType
{
    public class CGID : CGIDEncoding
    {
        private uint m_GIDID;

        public CGID(uint GIDID, List<byte> Encoding, ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1 Database)
            : base(Encoding, Database)
        {
            m_GIDID = GIDID;
        }

        public CGID(CGID GID)
            : base(GID)
        {
            m_GIDID = GID.m_GIDID;
        }

        public uint GIDID
        {
            get
            {
                return m_GIDID;
            }
        }

        public override List<byte> GetRawData()
        {
            List<byte> RawData = new List<byte>();

            // Identifier bytes precede the encoding header in the output.
            RawData.AddRange(CConversions.UInt32ToList(m_GIDID, true));
            RawData.AddRange(base.GetRawData());

            return RawData;
        }

        public override string ToString()
        {
            return HelperFunctions.ByteListToHexString(GetRawData());
        }
    }
}
