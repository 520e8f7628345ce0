/*
 * Forwards every IPIDBaseV1 member to a wrapped PID object and converts objects that cross the
 * boundary into their adapter forms. Values read from the source, namely byte data, qualified data
 * and PID information, are wrapped in new adapters on each read, and objects handed in are wrapped
 * or unwrapped before they reach the source. Plain values, byte lists and strings pass straight
 * through. The constructor and the Copy overloads that take an argument use
 * ConvertAdapterViewToSourceView, so this adapter type is stripped before reaching the source.
 */
using System;
using System.Collections.Generic;

using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    /// <summary>
    /// This adapter class allows any version of a PID interface to appear as if it were V1.  Although this is listed
    /// in the Adapter folder, this version will never be versioned because V1 is the initial version.
    /// Do not change this class to make is match a different or a later version.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterPIDV1InterfaceToV1Interface : IPIDBaseV1
    {
        IPIDBaseV1 m_PID;

        public CAdapterPIDV1InterfaceToV1Interface(IPIDBaseV1 PID)
        {
            m_PID = ConvertAdapterViewToSourceView(PID);
        }

        public override string ToString() { return m_PID.ToString(); }

                
        /// <summary>
        /// Passes the out parameter straight through, so whatever the source assigns is returned
        /// unwrapped, unlike the overloads below, which unwrap their argument.
        /// </summary>
        public void Copy(out IPIDBaseV1 ToCopy)
        {
            m_PID.Copy(out ToCopy);
        }
        public void CopyDataOnly(IPIDBaseV1 ToCopy)
        {
            m_PID.CopyDataOnly(ConvertAdapterViewToSourceView(ToCopy));
        }
        public void Copy(IPIDBaseV1 ToCopy)
        {
            m_PID.Copy(ConvertAdapterViewToSourceView(ToCopy));
        }

        public UInt64 PID { get { return m_PID.PID; } }
        /// <summary>
        /// Each read of PIDData builds a new byte data adapter, so two reads return different
        /// instances around the same source data; a null source value gives null.
        /// </summary>
        public IByteDataV1 PIDData
        {
            get
            {
                if(m_PID.PIDData != null)
                    return new CAdapterByteDataV1InterfaceToV1Interface(m_PID.PIDData); 
                
                return null;
            }

            set
            {
                // Null is stored as null, matching the getter, which maps a null value to null.
                m_PID.PIDData = value == null ? null : new CAdapterByteDataV1InterfaceToV1Interface(value);
            }
        }
        public IByteDataV1 OverriddenData
        {
            get
            {
                if (m_PID.OverriddenData != null)
                    return new CAdapterByteDataV1InterfaceToV1Interface(m_PID.OverriddenData);

                return null;
            }
        }
        public int PIDSize { get { return m_PID.PIDSize; } }
        public bool DefaultData { get { return m_PID.DefaultData; } set { m_PID.DefaultData = value; } }
        public bool Overridden { get { return m_PID.Overridden; } set { m_PID.Overridden = value; } }
        /// <summary>
        /// The getter copies the source list into a new list of wrapped items, so adding or
        /// removing items on the returned list leaves the source list unchanged; assign the
        /// property to change it.
        /// </summary>
        public List<IQualifiedDataV1> QualifiedData {
            get
            {
                List<IQualifiedDataV1> LocalList = new List<IQualifiedDataV1>(m_PID.QualifiedData.Count);
                foreach (IQualifiedDataV1 Data in m_PID.QualifiedData)
                {
                    LocalList.Add(new CAdapterQualifiedDataV1InterfaceToV1Interface(Data));
                }
                return LocalList;
            }

            // The setter likewise wraps each item of value into a fresh list before assigning it,
            // so the source never holds the caller's list instance.
            set
            {              
                List<IQualifiedDataV1> LocalList = new List<IQualifiedDataV1>(value.Count);
                foreach (IQualifiedDataV1 Data in value)
                {
                    LocalList.Add(new CAdapterQualifiedDataV1InterfaceToV1Interface(Data));
                }
                m_PID.QualifiedData = LocalList;
            }
        }

        /// <summary>
        /// The attribute is wrapped in a PID attribute adapter, whose constructor unwraps one
        /// existing adapter layer before the call reaches the source.
        /// </summary>
        public void ExtractData(IPIDAttributeV1 PIDAttribute, UNITS UnitsToConvert, out double ExtractedValue)
        {
            m_PID.ExtractData(new CAdapterPIDAttributeV1InterfaceToV1Interface(PIDAttribute), UnitsToConvert, out ExtractedValue);
        }
        public void UpdateData(double Data, IPIDAttributeV1 PIDAttribute, UNITS ValueInUnits)
        {
            m_PID.UpdateData(Data, new CAdapterPIDAttributeV1InterfaceToV1Interface(PIDAttribute), ValueInUnits);
        }
        public void UpdateData(byte[] Data, bool LSBFirst)
        {
            m_PID.UpdateData(Data, LSBFirst);
        }
        public void UpdateData(List<byte> Data, bool LSBFirst)
        {
            m_PID.UpdateData(Data, LSBFirst);
        }
        public void UpdateData(string Data, bool LSBFirst)
        { 
            m_PID.UpdateData(Data,LSBFirst); 
        }

       /// <summary>
       /// Index rules and range checks are those of the source object; the adapter adds none.
       /// </summary>
       public byte this[int Index]
        {
            get
            {
                return m_PID[Index];
            }

            set
            {
                m_PID[Index] = value;
            }
        }
       public List<byte> GetAt(uint Index, uint Count) { return m_PID.GetAt(Index,Count); }
       public string GetStringAt(uint Index, uint Count) { return m_PID.GetStringAt(Index,Count); }

       public List<byte> GetPIDList(bool LSBFirst) { return m_PID.GetPIDList(LSBFirst); }
       public int DataLength { get { return m_PID.DataLength; } }
       /// <summary>
       /// Checks m_PID for null before reading and returns null rather than throwing; a non-null
       /// source value is wrapped in a new PID information adapter on each read.
       /// </summary>
       public IPIDInformationV1 PIDInformation { 
           get 
           {
               if (m_PID == null || m_PID.PIDInformation == null)
                   return null;
              return new CAdapterPIDInformationV1InterfaceToV1Interface(m_PID.PIDInformation); 
           }

           set
           {
               m_PID.PIDInformation = value == null ? null : new CAdapterPIDInformationV1InterfaceToV1Interface(value); 
           } 
       }       
       public int TattleTale { get { return m_PID.TattleTale; } set { m_PID.TattleTale = value; } }
       public List<byte> GetAllData() { return m_PID.GetAllData(); }
       public void ClearData() { m_PID.ClearData(); }
       public void Insert(int Index, byte Data) { m_PID.Insert(Index, Data); }
       public void Add(byte Data) { m_PID.Add(Data); }
       public void AddRange(byte[] Data) { m_PID.AddRange(Data); }
       public void AddRange(List<byte> Data) { m_PID.AddRange(Data); }
       public void RemoveAt(int Index) { m_PID.RemoveAt(Index); }
       public void RemoveRange(int Index, int Count) { m_PID.RemoveRange(Index,Count); }


       /// <summary>
       /// Returns the inner source when PID is this adapter type and PID itself otherwise; for
       /// example, Copy(adapterOfB) hands B, not the adapter, to the source.
       /// </summary>
       internal static IPIDBaseV1 ConvertAdapterViewToSourceView(IPIDBaseV1 PID)
       {
           //Don't wrap if the interface is ours.
           CAdapterPIDV1InterfaceToV1Interface Adapter;
           IPIDBaseV1 ConvertedView;

           ConvertedView = PID;
           if ((Adapter = PID as CAdapterPIDV1InterfaceToV1Interface) != null)
           {        
               ConvertedView = Adapter.m_PID;             
           }

           return ConvertedView;

       }
    }


   
}
