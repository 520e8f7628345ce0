/*
 * Stores up to 15 ECM objects in the order they were added, skipping any whose DeviceID matches
 * one already stored regardless of case, and serves as its own enumerator over them. The cursor
 * lives in the list and GetEnumerator returns the list without resetting it, so Reset must be
 * called before each new pass.
 */
#region

using System;
using System.Collections;

#endregion

namespace SellaDor
{
    public class ECMList : IEnumerable, IEnumerator
    {
        #region class variables

        /// <summary>
        /// Once 15 ECMs are held, AddECM ignores further ones without error.
        /// </summary>
        private const int MAX_NUM_OF_ECM = 15;
        private ECM[] m_ECMCollection;
        private ArrayList m_ECMDeviceIdList;
        /// <summary>
        /// 1-based cursor: 0 means before the first ECM, and Current reads index m_CurrentECM - 1.
        /// </summary>
        private int m_CurrentECM;
        private int m_NumOfECMs;

        #endregion

        #region constructors

        public ECMList()
        {
            m_CurrentECM = 0;
            m_NumOfECMs = 0;
            m_ECMCollection = new ECM[MAX_NUM_OF_ECM];
            m_ECMDeviceIdList = new ArrayList(MAX_NUM_OF_ECM);
        }

        #endregion

        #region properties

        public int Count
        {
            get { return m_NumOfECMs; }
        }

        #endregion

        #region public functions

        public void AddECM(ECM _ECM)
        {
            bool IsDuplicate = false;

            //assume if the device id is different between 2 ecms than they are unique.
            if (m_NumOfECMs < MAX_NUM_OF_ECM)
            {
                foreach (string deviceId in m_ECMDeviceIdList)
                {
                    // ECMs without a parsed device ID all carry "Unavailable", so only the first
                    // of them is kept.
                    if (deviceId.Equals(_ECM.DeviceID, StringComparison.CurrentCultureIgnoreCase))
                    {
                        IsDuplicate = true;
                        break;
                    }                   
                }
 
                if (!IsDuplicate)
                {
                    m_ECMDeviceIdList.Add(_ECM.DeviceID);
                    m_ECMCollection[m_NumOfECMs] = _ECM;
                    m_NumOfECMs++;
                }
            }
        }

        public object Current
        {
            get { return m_ECMCollection[m_CurrentECM - 1]; }
        }

        public bool MoveNext()
        {
            if (m_CurrentECM < m_NumOfECMs)
            {
                m_CurrentECM++;
                return true;
            }
                
                return false;
        }

        public void Reset()
        {
            m_CurrentECM = 0;
        }

        public IEnumerator GetEnumerator()
        {
            return this;
        }

        #endregion
    }
}
