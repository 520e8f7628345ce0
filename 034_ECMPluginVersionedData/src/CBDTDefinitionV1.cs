/*
 * Pairs a BDTID string with its definition text as a serializable value object behind
 * IBDTDefinitionV1. Copies are made field by field through Copy(IBDTDefinitionV1), which both the
 * copy constructor and Copy(out ...) rely on.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    [Serializable()]
    public class CBDTDefinitionV1 : IBDTDefinitionV1, VersionedDataInterfaceV1<IBDTDefinitionV1>
    {
        private string m_BDTID;
        private string m_Definition;

        #region Public Methods
        public CBDTDefinitionV1(string BDTID, string Definition)
        {
            m_BDTID = BDTID;
            m_Definition = Definition;
        }
        #endregion

        #region Constructors
        public CBDTDefinitionV1(CBDTDefinitionV1 ToCopy)
        {
            this.Copy(ToCopy);
        }

        #endregion
        
        #region VersionedDataInterfaceV1<IBDTDefinitionV1> Members

        #region Copy
        /// <summary>
        /// Produces a new object via the copy constructor, so the out value never aliases this
        /// instance.
        /// </summary>
        public void Copy(out IBDTDefinitionV1 V1Obj)
        {
            V1Obj = new CBDTDefinitionV1(this);            
        }
        /// <summary>
        /// Takes both strings from the source as they are, including null; a null source throws
        /// NullReferenceException.
        /// </summary>
        public void Copy(IBDTDefinitionV1 V1Obj)
        {
            m_BDTID = V1Obj.BDTID;
            m_Definition = V1Obj.Definition;
        }
        #endregion //Copy

        #endregion //VersionedDataInterfaceV1<IBDTDefinitionV1> Members

        #region IBDTDefinitionV1 Members

        public string BDTID
        {
            get
            {
                return m_BDTID;
            }
            set
            {
                m_BDTID = value;
            }
        }

        public string Definition
        {
            get
            {
                return m_Definition;
            }
            set
            {
                m_Definition = value;
            }
        }
        #endregion
    }
}
