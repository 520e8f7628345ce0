/*
 * Describes one trainer application to COM as an ID, a name and a description. The class behind it
 * is hidden from COM and immutable: it keeps the three values given to its constructor and returns
 * them through read-only properties.
 */
using System;
using System.Runtime.InteropServices;

namespace TrainerWrapper
{
    [Guid("371DC28C-110F-411f-8A0C-7ECEEBC336DD")]
    [ComVisible(true)]
    public interface ITrainerApplication
    {
        [DispId(1)]
        Int32 ApplicationID { get; }

        [DispId(2)]
        String Name { get; }

        [DispId(3)]
        String Description { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(false)]
    public class CComTrainerApplication : ITrainerApplication
    {
        private String m_Name;
        private String m_Description;
        private Int32 m_ApplicationID;

        /// <summary>
        /// Values are stored as given, so a null name or description reaches COM callers unchanged.
        /// </summary>
        public CComTrainerApplication(Int32 ApplicationID, String Name, String Description)
        {
            m_ApplicationID = ApplicationID;
            m_Name = Name;
            m_Description = Description;
        }

        public String Name
        {
            get { return m_Name; }
        }

        public String Description
        {
            get { return m_Description; }
        }

        public Int32 ApplicationID
        {
            get { return m_ApplicationID; }
        }
    }
}
