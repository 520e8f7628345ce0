/*
 * Exposes a read-only, index-based list of trainer application entries to COM clients. The
 * interface fixes the dispatch IDs that COM callers use. The implementing class is hidden from
 * COM; .NET code fills it through Add, and COM callers then read it through At and Count.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace TrainerWrapper
{
    [Guid("8B8B1E20-D115-4f76-844C-55FBAC73EE22")]
    [ComVisible(true)]
    public interface ICollTrainerApplications
    {
        [DispId(1)]
        ITrainerApplication At(Int32 Index);

        [DispId(2)]
        Int32 Count
        {
            get;
        }
    }


    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(false)]
    public class CComCollTrainerApplications : ICollTrainerApplications
    {
        private System.Collections.Generic.List<ITrainerApplication> m_Applications;

        public CComCollTrainerApplications()
        {
            m_Applications = new List<ITrainerApplication>();
        }

        public void Add(ITrainerApplication Application)
        {
            m_Applications.Add(Application);
        }

        public ITrainerApplication At(Int32 Index)
        {
            if (Index < 0 || Index >= this.Count)
            {
                // Indices are zero-based, so with three entries 0 to 2 return an entry, while -1
                // or 3 raise a COMException in place of the list's own exception.
                throw new COMException("Index is out of range.", -4);
            }
            return m_Applications[Index];
        }

        public Int32 Count
        {
            get { return m_Applications.Count; }
        }
    }
}
