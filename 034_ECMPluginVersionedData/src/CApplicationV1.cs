/*
 * Holds an application's ID, name and description behind IApplicationV1. The copy constructor and
 * both Copy overloads all go through Copy(IApplicationV1), so copying is defined in one place.
 */
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    public class CApplicationV1 : IApplicationV1, VersionedDataInterfaceV1<IApplicationV1>
    {
        private int m_ApplicationID;
        private string m_Name;
        private string m_Description;

        public CApplicationV1(int ApplicationID, string Name, string Description)
        {
            m_ApplicationID = ApplicationID;
            m_Name = Name;
            m_Description = Description;
        }
        /// <summary>
        /// Delegates to Copy(IApplicationV1) so both copy paths stay in step.
        /// </summary>
        public CApplicationV1(CApplicationV1 ToCopy)
        {
            this.Copy(ToCopy);
        }

        #region VersionedDataInterfaceV1<IApplicationV1> Members

        /// <summary>
        /// Returns a separate instance; .NET strings are immutable, so sharing the name and
        /// description references with the copy is harmless.
        /// </summary>
        public void Copy(out IApplicationV1 ToCopy)
        {
            ToCopy = new CApplicationV1(this);
        }

        /// <summary>
        /// Replaces all three fields from the source. Null strings are copied as null, and a null
        /// source throws NullReferenceException.
        /// </summary>
        public void Copy(IApplicationV1 ToCopy)
        {
            m_ApplicationID = ToCopy.ApplicationID;
            m_Name = ToCopy.Name;
            m_Description = ToCopy.Description;
        }

        #endregion VersionedDataInterfaceV1<IApplicationV1> Members

        #region IApplicationV1 Members
        public int ApplicationID
        {
            get
            {
                return m_ApplicationID;
            }
            set
            {
                m_ApplicationID = value;
            }
        }

        public string Name
        {
            get
            {
                return m_Name;
            }
            set
            {
                m_Name = value;
            }
        }

        public string Description
        {
            get
            {
                return m_Description;
            }
            set
            {
                m_Description = value;
            }
        }
        #endregion
    }
}
