/*
 * Wraps a J1939 proprietary acknowledgement code as a serializable PID-information record that can
 * be copied, tested for success and turned into bytes. The code lives in one field, which both
 * constructors, the Copy overloads and the Code property read or set.
 */
using System;
using System.Collections.Generic;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.J1939Codes;
using EDBXLib;

namespace ECMPlugin.VersionedData
{
    [Serializable]
    public class CJ1939ProprietaryAckV1 : IJ1939ProprietaryAckV1
    {
        private J1939ProprietaryAckCodes m_AckCode;
       

        #region VersionedDataInterfaceV1<IPIDInformationV1> Members

        public CJ1939ProprietaryAckV1(J1939ProprietaryAckCodes AckCode)
        {
            m_AckCode = AckCode;
            
        }

        public CJ1939ProprietaryAckV1(CJ1939ProprietaryAckV1 ToCopy)
        {
            // The cast selects the interface Copy overload, which reads the source through its
            // Code property.
            Copy((IPIDInformationV1) ToCopy);
        }

        public void Copy(out IPIDInformationV1 ToCopy)
        {
            ToCopy =new CJ1939ProprietaryAckV1(this);
        }

        public void Copy(IPIDInformationV1 ToCopy)
        {
            var ToCopyAsJ1039ProprietaryAck = ToCopy as IJ1939ProprietaryAckV1;
            // Inputs that are not proprietary acks are ignored, so the current code is kept; from
            // the copy constructor that is the enum's default value.
            if (ToCopyAsJ1039ProprietaryAck != null)
            {
                m_AckCode = ToCopyAsJ1039ProprietaryAck.Code;
            }
        }

        #endregion

        #region IPIDInformationV1 Members

        public PIDInformationTypes PIDType
        {
            get { return PIDInformationTypes.J1939ProprietaryAck; }
        }

        public bool IsSuccess()
        {
            return (m_AckCode == J1939ProprietaryAckCodes.SuccessfulWrite);
        }

        public List<byte> GetCode()
        {
            List<byte> Code = new List<byte>(2);
            // High byte first: a code value of 0x1234 gives [0x12, 0x34], and bits above 16 are
            // dropped.
            Code.Add((byte)((int) m_AckCode >> 8));
            Code.Add((byte)m_AckCode);            
            return Code;
        }

        /// <summary>
        /// Matches the two bytes GetCode writes.
        /// </summary>
        public int CodeDataLength
        {
            get { return 2; }
        }

        #endregion

        #region PublicMembers
        public J1939ProprietaryAckCodes Code
        {
            get
            {
                return m_AckCode;
            }
            set
            {
                m_AckCode = value;
            }
        }

        #endregion
  
    }
}
