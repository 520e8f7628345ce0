using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using ECMPlugin.Views.Interfaces;
using Common;

namespace ECMPlugin.VersionedData
{

    /// <summary>
    /// A top-level object owns a CByteDatalist. Each named variable is another CByteDataV1 that
    /// shares the same list and is seen through its own index window. A byte written through a
    /// variable is therefore visible in the parent, and the reverse.
    /// </summary>
    [Serializable()]
    public class CByteDataV1 : IByteDataV1
    {
        #region Constructors

        /// <summary>
        /// Copy Constructor.  This constructor is called inside the clone function.
        /// The actual cloning is accomplished by the Copy() function.
        /// </summary>
        /// <param name="ToCopy"></param>
        public CByteDataV1(CByteDataV1 ToCopy)
        {
            // The copy gets its own byte list and new variable objects, so later edits to either
            // object do not reach the other.
            Copy(ToCopy);
        }

        /// <summary>
        /// Default Constructor
        /// </summary>
        public CByteDataV1()
        {
            m_Data = new CByteDatalist(this);
        }


        /// <summary>
        /// Constructor that takes the length
        /// </summary>
        /// <param name="Count">Length to preallocate</param>
        public CByteDataV1(int Count)
        {
            m_Data = new CByteDatalist(Count, this);
        }

        /// <summary>
        /// Constructor that takes already the data
        /// </summary>
        /// <param name="collection">Data to be added to the array</param>
        public CByteDataV1(IEnumerable<byte> collection)
        {
            m_Data = new CByteDatalist(collection, this);
        }


        /// <summary>
        /// Used only for variables. Registration in the shared list must happen before m_Data is
        /// set. Index is relative to Parent and is turned into an absolute offset inside
        /// AddByteData.
        /// </summary>
        protected CByteDataV1(CByteDataV1 Parent, int Index, int Count)
        {
            //Set the indexing first
            Parent.m_Data.AddByteData(this, Parent, Index, Count);

            //Set the datalist
            m_Data = Parent.m_Data;
        }
        #endregion

        #region Copy

        /// <summary>
        /// Copy to an input object
        /// </summary>
        /// <param name="V1Obj">Object to copy to</param>
        public void Copy(out IByteDataV1 V1Obj)
        {
            V1Obj = new CByteDataV1(this);
        }

        /// <summary>
        /// Copy from an input object
        /// </summary>
        /// <param name="V1Obj">Object to copy from</param>
        public void Copy(IByteDataV1 V1Obj)
        {
            // Reset first so a repeated Copy does not keep the variables from an earlier state.
            m_Variables = new Dictionary<string, CByteDataV1>();

            //Copy over the data
            m_Data = new CByteDatalist(V1Obj.GetAllData(), this);

            //Copy the variables
            CopyVariables(this, V1Obj);
        }

        /// <summary>
        /// Recursive function that copies the variables to the appriate locations
        /// </summary>
        /// <param name="CopyTo">The class copy the variable data to</param>
        /// <param name="CopyFrom">The interface to copy the info from</param>
        private static void CopyVariables(CByteDataV1 CopyTo, IByteDataV1 CopyFrom)
        {
            if (CopyFrom == null || CopyTo == null)
            {
                throw new ArgumentNullException("CByteDataV1::CopyVariables - null arguments.");
            }


            CByteDataV1 VarPtr;
            int Index, Count;

            // GetVariable returns indices relative to the source's own window. The new variable
            // adds CopyTo's absolute start back, so the layout is kept at every nesting level. A
            // duplicate name makes Dictionary.Add throw.
            foreach (string name in CopyFrom.GetVariableNames())
            {
                CopyFrom.GetVariable(name, out Index, out Count);

                VarPtr = new CByteDataV1(CopyTo, Index, Count);

                CopyTo.m_Variables.Add(name, VarPtr);

                // Recursion copies variables of variables. Depth equals the nesting depth of the
                // source.
                CopyVariables(VarPtr, CopyFrom[name]);
            }
        }
        #endregion

        #region List Functions
        public List<string> GetVariableNames()
        {
            return new List<string>(m_Variables.Keys);
        }

        /// <summary>
        /// The result is relative to this object's window, or -1 if the byte is not found. For
        /// example, with a window at absolute 10 and a match at 13, the result is 3.
        /// </summary>
        public int IndexOf(byte item)
        {
            return m_Data.IndexOf(this, item);
        }

        public void Insert(int index, byte item)
        {
            m_Data.Insert(this, index, item);
        }

        public void InsertRange(int index, IEnumerable<byte> Collection)
        {
            m_Data.InsertRange(this, index, Collection);
        }

        /// <summary>
        /// The string is turned into bytes by HexStringToByteList before insertion.
        /// </summary>
        public void InsertRange(int index, string Data)
        {
            m_Data.InsertRange(this, index, UnversionedData.Functions.HelperFunctions.HexStringToByteList(Data));
        }

        public void RemoveAt(int index)
        {
            m_Data.RemoveAt(this, index);
        }

        public byte this[int index]
        {
            get
            {
                return m_Data.GetAt(this, index);
            }
            set
            {
                m_Data.SetAt(this, index, value);
            }
        }

        /// <summary>
        /// Unknown names throw rather than return null.
        /// </summary>
        public IByteDataV1 this[string VariableName]
        {
            get
            {
                if (!ContainsVariable(VariableName))
                {
                    throw new ArgumentException(VariableName + " not found in the variable list.");
                }
                return m_Variables[VariableName];
            }
        }

        public override string ToString()
        {
            // Each byte becomes two uppercase hex digits. For example, {0x0A, 0xFF} gives "0AFF".
            return GetStringAt(0, Count);
        }

        public string GetStringAt(int Index, int Count)
        {
            StringBuilder sb = new StringBuilder();
            List<byte> Data = GetRange(Index, Count);
            foreach(byte ByteData in Data)
            {
                sb.Append(ByteData.ToString("X2"));
            }

            return sb.ToString();
        }

        
        public List<byte> GetRange(int Index, int Count)
        {
            return new List<byte>(m_Data.GetRange(this, Index, Count));
        }

        public List<byte> GetAllData()
        {
            List<byte> Data = null;
            // The empty case returns a fresh empty list rather than null.
            if (Count > 0)
            {
                Data = GetRange(0, Count);
            }
            else
            {
                Data = new List<byte>();
            }

            return Data;
        }

        public byte[] ToArray()
        {
            return GetAllData().ToArray();
        }


        public void Add(byte item)
        {
            m_Data.Add(this, item);
        }

        public void AddRange(byte[] Data)
        {
            m_Data.AddRange(this, Data);
        }

        public void AddRange(List<byte> Data)
        {
            m_Data.AddRange(this, Data);
        }

        public void AddRange(string Data)
        {
            m_Data.AddRange(this, UnversionedData.Functions.HelperFunctions.HexStringToByteList(Data));
        }

        /// <summary>
        /// Removes the bytes in this window from the shared list, so the parent shrinks too.
        /// Variable entries stay registered, with their counts reduced to what remains.
        /// </summary>
        public void Clear()
        {
            //Remove the sub objects
            m_Data.Clear(this);
        }

        public bool Contains(byte item)
        {
            return IndexOf(item) >= 0;
        }

        public void CopyTo(byte[] array, int arrayIndex)
        {
            m_Data.CopyTo(this, 0, array, arrayIndex, Count);
        }

        public void CopyTo(byte[] array)
        {
            this.CopyTo(array, 0);
        }

        public void CopyTo(int index, byte[] array, int arrayIndex, int count)
        {
            m_Data.CopyTo(this, index, array, arrayIndex, count);

        }

        public int Count
        {
            get
            {
                return m_Data.GetCount(this);
            }
        }

        /// <summary>
        /// This is relative to the parent's start, not an absolute offset into the shared list.
        /// </summary>
        protected int Index
        {
            get
            {
                return m_Data.GetExternalIndex(this);
            }
        }

        //!!All of these data objects are read/write as you want direct write access to the data
        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }

        public bool Remove(byte item)
        {
            return m_Data.Remove(this, item);
        }

        public void RemoveRange(int Index, int Count)
        {
            m_Data.RemoveRange(this, Index, Count);
        }

        public IEnumerator<byte> GetEnumerator()
        {
            // Enumerates a copy of the range, so changing the data while iterating does not affect
            // this enumerator.
            return m_Data.GetRange(this, 0, Count).GetEnumerator();
        }

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_Data.GetRange(this, 0, Count).GetEnumerator();
        }

        #endregion
        #endregion

        #region byte extractors

        public byte GetByte(int Index)
        {
            return m_Data.GetAt(this, Index);
        }

        /// <summary>
        /// Gets the 16-bit value at a specific index.
        /// </summary>
        /// <param name="Index">where the MSB of the value is located</param>
        /// <returns></returns>
        public UInt16 GetWORD(int Index)
        {
            // With no flag, the byte at Index is treated as the most significant.
            return GetWORD(Index, false);
        }

        /// <summary>
        /// Gets the 32-bit value at a specific index.
        /// </summary>
        /// <param name="Index">where the MSB of the value is located</param>
        /// <returns></returns>
        public UInt32 GetDWORD(int Index)
        {
            return GetDWORD(Index, false);
        }

        public UInt64 GetQWORD(int Index)
        {
            return GetQWORD(Index, false);
        }


        public UInt16 GetWORD(int Index, bool LSBFirst)
        {
            //create a list and get the data
            List<byte> Bytes = new List<byte>(2);
            
            //add the first byte
            Bytes.Add(GetByte(Index)); 
            
            //check to see if there is a second byte
            if (Index + 1 < Count)                      
                Bytes.Add(GetByte(Index + 1));          //byte 2

            //return the 16 bit variable
            return Common.CConversions.ListToUInt16(Bytes, !LSBFirst);
        }


        public UInt32 GetDWORD(int Index, bool LSBFirst)
        {
            List<byte> Bytes = new List<byte>(4);
            // Index is advanced past the first byte, so at most 3 more are read. For example,
            // Index 2 with Count 4 reads byte 2, then i = min(3, 4-3) = 1 more byte.
            Bytes.Add(GetByte(Index++)); //byte 1
            int i = Math.Min(3, Count - Index);
            if (i > 0)
                Bytes.AddRange(GetRange(Index, i)); 

            return Common.CConversions.ListToUInt32(Bytes, !LSBFirst);
        }


        public UInt64 GetQWORD(int Index, bool LSBFirst)
        {
            List<byte> Bytes = new List<byte>(4);
            Bytes.Add(GetByte(Index++)); //byte 1
            // Same scheme as GetDWORD, with up to 7 bytes after the first. The list grows past its
            // initial capacity of 4 as needed.
            int i = Math.Min(7, Count - Index);
            if (i > 0)
                Bytes.AddRange(GetRange(Index, i)); 

            return Common.CConversions.ListToUInt64(Bytes, !LSBFirst);
        }
        #endregion


        #region Variable Functions
        /// <summary>
        /// Adds the variable to the list.  zero reference to the beginning of the packet
        /// </summary>
        /// <param name="VariableName">Variable name to look up the variable by</param>
        /// <param name="Index">Zero referenced index</param>
        /// <param name="Count">Number of variables</param>
        public IByteDataV1 AddVariable(string VariableName, int Index, int Count)
        {
            CByteDataV1 VarPtr;
            // A new name creates a variable sharing this object's list. Index and Count are
            // clamped to this object's window by AddByteData.
            if (!m_Variables.TryGetValue(VariableName, out VarPtr))
            {
                VarPtr = new CByteDataV1(this, Index, Count);
                m_Variables.Add(VariableName, VarPtr);
            }
            else
            {
                m_Data.AddByteData(VarPtr, this, Index, Count);
            }

            return VarPtr;
        }

        public IByteDataV1 GetVariable(string VariableName, out int Index, out int Count)
        {
            //Check to see if it's in the variable list
            if (!ContainsVariable(VariableName))
            {
                throw new ArgumentException(string.Format("GetVariable - Variable {0} not in the variable list.", VariableName));
            }

            CByteDataV1 VarPtr = m_Variables[VariableName];

            // Both values are relative to this object, in the form CopyVariables and AddVariable
            // expect.
            Index = VarPtr.Index;
            Count = VarPtr.Count;

            return VarPtr;
        }

        /// <summary>
        /// Removes a Variable 
        /// </summary>
        /// <param name="VariableName"></param>
        public void RemoveVariable(string VariableName)
        {
            if (ContainsVariable(VariableName))
            {
                // Removing a variable also deletes its bytes from the shared list, so this object
                // and every ancestor shrink by its Count.
                m_Data.RemoveByteData(m_Variables[VariableName]);
                m_Variables.Remove(VariableName);                
            }
        }

        public void ClearVariables()
        {
            // Iterates over a copied name list, because RemoveVariable changes m_Variables.
            foreach(string name in GetVariableNames())
            {
                RemoveVariable(name);
            }
        }


        /// <summary>
        /// Checks to see if the variable is in the variable list
        /// </summary>
        /// <param name="VariableName"></param>
        /// <returns></returns>
        public bool ContainsVariable(string VariableName)
        {
            return m_Variables.ContainsKey(VariableName);
        }
        #endregion

        #region DataLists
        /// <summary>
        /// This class handles the underlying list of bytes for the system class.
        /// It handles the nesting of sub-classes as well
        /// </summary>
        [Serializable()]
        private class CByteDatalist
        {

            #region Constructors
            /// <summary>
            /// This is only called from the base class constructor
            /// </summary>
            /// <param name="ByteData"></param>
            public CByteDatalist(CByteDataV1 ByteData)
            {
                m_Data = new List<byte>();

                //Add this top level data to the list as well
                AddByteData(ByteData, null, 0, 0);

            }

            /// <summary>
            /// This is only called by the base class constructor
            /// </summary>
            /// <param name="Count"></param>
            public CByteDatalist(int Count, CByteDataV1 ByteData)
            {
                // Count is only a preallocated capacity. The top-level window still starts with
                // zero bytes.
                m_Data = new List<byte>(Count);

                //Add this top level data to the list as well
                AddByteData(ByteData, null, 0, 0);
            }

            /// <summary>
            /// This is only called by the base class constructor
            /// </summary>
            /// <param name="Collection"></param>
            public CByteDatalist(IEnumerable<byte> Collection, CByteDataV1 ByteData)
            {
                // The top-level window covers the whole collection.
                m_Data = new List<byte>(Collection);

                //Add this top level data to the list as well
                AddByteData(ByteData, null, 0, m_Data.Count);
            }


            /// <summary>
            /// Function that is used in the constructor - adds a signal to the internal list
            /// </summary>
            /// <param name="ByteData"></param>
            public void AddByteData(CByteDataV1 ByteData, CByteDataV1 Parent, int Index, int Count)
            {
                // Each CByteDataV1 has a single entry, because it is the key in m_Indexing. A
                // variable registered again under the same parent has its window redefined.
                if (ByteData == null)
                {
                    throw new ArgumentNullException("AddByteData - ByteData cannot be null.");
                }

                if (m_Indexing.ContainsKey(ByteData))
                {
                    if (Parent == null || m_Indexing[ByteData].Parent != Parent)
                    {
                        throw new ArgumentException("CByteDatalist::AddByteData - Item already added to the list.");
                    }
                    m_Indexing.Remove(ByteData);
                }

                //Do some bounds checking
                if (Count < 0)
                {
                    // Negative arguments are clamped to 0 rather than rejected.
                    Count = 0;
                }

                if (Index < 0)
                {
                    Index = 0;
                }

                //bounds check adding variable
                if (Parent != null)
                {
                    // The stored index is absolute in m_Data. For example, a parent at absolute 4
                    // with a child Index of 2 gives a stored Index of 6.
                    int PIndex = GetIndex(Parent, 0);
                    int PCount = GetCount(Parent);

                    //adjust the index
                    Index += PIndex;
                    if (Index > (PIndex + PCount))
                    {
                        Index = PIndex + PCount;
                    }

                    // The count is trimmed so the child ends no later than the parent. For
                    // example, a parent covering 4..9 with a child at 8 and Count 5 gives Count 2.
                    if ((Index + Count) > (PIndex + PCount))
                    {
                        Count = (PIndex + PCount) - Index;
                    }
                }

                //Do the actual insert
                m_Indexing.Add(ByteData, new CVariableIndexing(Index, Count, Parent));
            }

            public void RemoveByteData(CByteDataV1 ByteData)
            {
                // The bytes are removed first, while the entry still exists. Clear needs the entry
                // to find the range and to shrink the ancestors.
                Clear(ByteData);
                m_Indexing.Remove(ByteData);
            }
            #endregion


            #region Variable & Indexing


            public void SetAt(CByteDataV1 ByteData, int Index, byte Data)
            {
                BoundsChecking(ByteData, Index, 1, "CByteDatalist::SetAt");

                //Determine the index
                int ExternalIndex = GetIndex(ByteData, Index);


                m_Data[ExternalIndex] = Data;
            }

            public byte GetAt(CByteDataV1 ByteData, int Index)
            {
                BoundsChecking(ByteData, Index, 1, "CByteDatalist::GetAt");

                //Determine the index
                int ExternalIndex = GetIndex(ByteData, Index);


                return m_Data[ExternalIndex];
            }


            public List<byte> GetRange(CByteDataV1 ByteData, int Index, int Count)
            {
                BoundsChecking(ByteData, Index, Count, "CByteDatalist::GetRange");

                int ExternalIndex = GetIndex(ByteData, Index);

                return m_Data.GetRange(ExternalIndex, Count);
            }

            public int IndexOf(CByteDataV1 ByteData, byte item, int Index, int Count)
            {
                BoundsChecking(ByteData, Index, Count, "CByteDatalist::IndexOf");

                int RealIndex = GetIndex(ByteData, Index);

                // Searches only inside this window, so matches in sibling or outer ranges are
                // ignored.
                int Return = m_Data.IndexOf(item, RealIndex, Count);

                if (Return > -1)
                {
                    Return -= RealIndex;
                }

                return Return;
            }

            public int IndexOf(CByteDataV1 ByteData, byte item)
            {
                int Count = GetCount(ByteData);
                int Index = GetIndex(ByteData, 0);

                int Return = m_Data.IndexOf(item, Index, Count);
                
                if (Return > -1)
                {
                    Return -= Index;
                }

                return Return;
            }


            public void Add(CByteDataV1 ByteData, byte Item)
            {
                Insert(ByteData, GetCount(ByteData), Item);
            }

            public void AddRange(CByteDataV1 ByteData, IEnumerable<byte> Collection)
            {
                InsertRange(ByteData, GetCount(ByteData), Collection);
            }

            /// <summary>
            /// An out-of-range index is clamped to the window's ends rather than throwing. An
            /// insert at Count appends at the end of this window, not at the end of the list.
            /// </summary>
            public void Insert(CByteDataV1 ByteData, int index, byte item)
            {
                int Count = GetCount(ByteData);

                //Do the bounds checking
                if (index > Count)
                {
                    index = Count;
                }

                //check to make sure that the index is greater than 0
                if (index < 0)
                {
                    index = 0;
                }

                //Determine the real internal index
                int RealIndex = GetIndex(ByteData, index);

                //Do the insert into the datalist
                m_Data.Insert(RealIndex, item);

                // The shared list has changed, so every window must be re-based before any further
                // access.
                AdjustIndexingAfterInsert(ByteData, RealIndex, 1);
            }

            public void InsertRange(CByteDataV1 ByteData, int index, IEnumerable<byte> Collection)
            {
                int Count = GetCount(ByteData);
                if (index > Count)
                {
                    index = Count;
                }

                //check to make sure that the index is greater than 0
                if (index < 0)
                {
                    index = 0;
                }

                //Determine the real internal index
                int RealIndex = GetIndex(ByteData, index);

                //Do the insert into the datalist
                int OriginalCount = m_Data.Count;
                m_Data.InsertRange(RealIndex, Collection);
                // The inserted length is measured from the list size, because the collection may
                // be enumerable only once.
                AdjustIndexingAfterInsert(ByteData, RealIndex, m_Data.Count - OriginalCount);
            }


            public void RemoveRange(CByteDataV1 ByteData, int Index, int Count)
            {
                BoundsChecking(ByteData, Index, Count, "CByteDatalist::RemoveRange");

                int RealIndex = GetIndex(ByteData, Index);

                m_Data.RemoveRange(RealIndex, Count);

                //Adjust the indexing after removing data
                AdjustIndexingAfterRemove(ByteData, RealIndex, Count);
            }

            public void RemoveAt(CByteDataV1 ByteData, int index)
            {
                BoundsChecking(ByteData, index, 1, "CByteDatalist::RemoveAt");

                //determine the real index
                int RealIndex = GetIndex(ByteData, index);
                m_Data.RemoveAt(RealIndex);

                AdjustIndexingAfterRemove(ByteData, RealIndex, 1);
            }


            public bool Remove(CByteDataV1 ByteData, byte item)
            {
                //get some start indicies

                int Count = GetCount(ByteData);
                int RealIndex = GetIndex(ByteData, 0);
                bool Return = false;

                // Removes only the first match inside this window.
                int Index = m_Data.IndexOf(item, RealIndex, Count);

                if (Index >= 0)
                {
                    Return = true;
                    m_Data.RemoveAt(Index);

                    //Adjust the indexing after removing data
                    AdjustIndexingAfterRemove(ByteData, Index, 1);
                }

                return Return;
            }


            public void CopyTo(CByteDataV1 ByteData, byte[] array)
            {
                int RealIndex = GetIndex(ByteData, 0);
                int Count = GetCount(ByteData);
                m_Data.CopyTo(RealIndex, array, 0, Count);
            }

            public void CopyTo(CByteDataV1 ByteData, int index, byte[] array, int arrayIndex, int count)
            {
                BoundsChecking(ByteData, index, count, "CByteDatalist::CopyTo");

                int RealIndex = GetIndex(ByteData, index);

                m_Data.CopyTo(RealIndex, array, arrayIndex, count);
            }

            
            //All handled by the internal classes
            public int GetCount(CByteDataV1 ByteData)
            { 
                return m_Indexing[ByteData].Count;
            }

            public void Clear(CByteDataV1 ByteData)
            {
                // An empty window calls RemoveRange with 0 bytes. This passes the bounds check and
                // changes nothing.
                RemoveRange(ByteData, 0, GetCount(ByteData));
            }


            public int GetExternalIndex(CByteDataV1 ByteData)
            {
                CByteDataV1 Parent = m_Indexing[ByteData].Parent;
                int Index = 0;
                // The top level has no parent, so its stored absolute index is returned as is.
                if (Parent == null)
                    Index = m_Indexing[ByteData].Index;
                else
                    Index = m_Indexing[ByteData].Index - m_Indexing[Parent].Index;

                return Index;
            }


            public int GetIndex(CByteDataV1 ByteData, int RequestedIndex)
            {
                // Converts an index within the window to an absolute index in m_Data. No bounds
                // are checked here.
                return m_Indexing[ByteData].Index + RequestedIndex;
            }

            #endregion

            #region Supporting Functions
            private void BoundsChecking(CByteDataV1 ByteData, int index, int count, string FunctionName)
            {
                int Count = GetCount(ByteData);
                // The whole range must lie inside this object's window. A zero count at index
                // Count is allowed.
                if (index < 0 || count < 0 || (index + count) > Count)
                {
                    throw new System.ArgumentOutOfRangeException(FunctionName + " - Index out of range");
                }

            }

            private void AdjustIndexingAfterInsert(CByteDataV1 ByteData, int RealIndex, int Count)
            {
                //Adjust the indexing after inserting data
                foreach (KeyValuePair<CByteDataV1, CVariableIndexing> kvp in m_Indexing)
                {
                    //Make sure the data being adjusted is not the same as the calling indexing
                    if (ByteData == kvp.Key || IsParent(ByteData, kvp.Key))
                    {
                        kvp.Value.Count += Count;
                    }
                    else
                    {
                        kvp.Value.AdjustAfterInsert(RealIndex, Count);
                    }
                }
            }


            private void AdjustIndexingAfterRemove(CByteDataV1 ByteData, int RealIndex, int Count)
            {
                //Adjust the indexing after removing data
                foreach (KeyValuePair<CByteDataV1, CVariableIndexing> kvp in m_Indexing)
                {
                    //Make sure the data being adjusted is not the same as the calling indexing
                    if (ByteData == kvp.Key || IsParent(ByteData, kvp.Key))
                    {
                        kvp.Value.Count -= Count;
                    }
                    else
                    {
                        kvp.Value.AdjustAfterRemove(RealIndex, Count);
                    }
                }
            }


            private bool IsParent(CByteDataV1 PossibleChild, CByteDataV1 PossibleParent)
            {

                // Walks up the parent chain until the top level, whose parent is null.
                CByteDataV1 Parent = m_Indexing[PossibleChild].Parent;
                bool Return = false;
                while (Parent != null)
                {
                    if (Parent == PossibleParent)
                    {
                        Return = true;
                        break;
                    }
                    else
                    {
                        Parent = m_Indexing[Parent].Parent;
                    }

                }

                return Return;
            }
            #endregion

            #region Private member data

            /// <summary>
            /// Actual datalist
            /// </summary>
            private List<byte> m_Data;

            /// <summary>
            /// Informs the lists where every variable is located.  The key into the array
            /// is the signal as that value is unique 
            /// </summary>
            private Dictionary<CByteDataV1, CVariableIndexing> m_Indexing = new Dictionary<CByteDataV1, CVariableIndexing>();
            #endregion

            /// <summary>
            /// Helper class to handle the indexing of the variable data.  
            /// Index - (inclusive) starting offset into list of the specific Byte at a given level
            /// Count - the length for a particualar Byte Class variable
            /// Parent - the parent Byte data class
            /// </summary>
            [Serializable()]
            private class CVariableIndexing
            {

                #region Constructors
                public CVariableIndexing(int Index, int Count)
                {
                    m_Count = Count;
                    m_Index = Index;
                    m_Parent = null;
                }

                public CVariableIndexing(int Index, int Count, CByteDataV1 Parent)
                {
                    m_Count = Count;
                    m_Index = Index;
                    m_Parent = Parent;
                }
                #endregion

                #region Variable Manipulators
                public void AdjustAfterInsert(int Index, int Count)
                {

                    // An insert at or before this window's start shifts the whole window right.
                    if (Index <= m_Index)
                    {
                        m_Index += Count;
                    }
                    else if (Index > m_Index && Index < (m_Index + m_Count))
                    {
                        //Now we have to adjust the count by the amount
                        m_Count += Count;
                    }
                }


                public void AdjustAfterRemove(int Index, int Count)
                {
                    //determine the overlap
                    int Overlap = 0;

                    {
                        // Overlap is the number of removed bytes inside this window. It is
                        // negative when the ranges are disjoint. For example, a window 10..13 with
                        // a removal of 8..11 gives min(14,12) - max(10,8) = 2, so Count becomes 2.
                        Overlap = Math.Min((m_Index + m_Count), (Index + Count)) - Math.Max(m_Index, Index);
                    }

                    if (Overlap >= 0)
                    {
                        m_Count -= Overlap;
                    }


                    //if the removed section starts before the variable entry, then adjust the index backward
                    int AdjIndex = Math.Min(m_Index - Index, Count);
                    if (AdjIndex > 0)
                    {
                        m_Index -= AdjIndex;
                    }
                }


                #endregion
                #region Properties

                public int Index
                {
                    get
                    {
                        return m_Index;
                    }

                    set
                    {
                        m_Index = value;
                    }
                }

                public int Count
                {
                    get
                    {
                        return m_Count;
                    }

                    set
                    {
                        m_Count = value;
                    }
                }

                public CByteDataV1 Parent
                {
                    get
                    {
                        return m_Parent;
                    }

                    set
                    {
                        m_Parent = value;
                    }
                }



                #endregion

                #region Member Data
                private int m_Index;
                private int m_Count;
                private CByteDataV1 m_Parent;
                #endregion
            }
        }
        #endregion

        #region Member Data
        /// <summary>
        /// Actual datasttructure that holds the data - pass it around by reference
        /// </summary>
        private CByteDatalist m_Data;

        /// <summary>
        /// Class that stores data inside Extra List
        /// </summary>
        private Dictionary<string, CByteDataV1> m_Variables = new Dictionary<string, CByteDataV1>();
        #endregion

    }
}
