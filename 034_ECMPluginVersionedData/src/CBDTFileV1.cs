using System;
using System.Collections.Generic;
using ECMPlugin.Views.Interfaces;
using UnversionedData.Functions;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// Version 1 of the CBDTFileV1 class.
    /// </summary>
    [Serializable()]
    public class CBDTFileV1 : IBDTFileV1, VersionedDataInterfaceV1<IBDTFileV1>
    {
        private int m_BlockID;
        private int m_Index;
        private List<byte> m_File;

        /// <summary>
        /// Constructor that sets all data
        /// </summary>
        /// <param name="BlockID">BlockID</param>
        /// <param name="Index">Index</param>
        /// <param name="File">Hexstring</param>
        public CBDTFileV1(int BlockID, int Index, string File)
        {
            m_BlockID = BlockID;
            m_Index = Index;
            m_File = HelperFunctions.HexStringToByteList(File);
        }
        /// <summary>
        /// Another constructor
        /// </summary>
        /// <param name="BlockID">BlockID</param>
        /// <param name="Index">Index</param>
        /// <param name="File">Binary</param>
        public CBDTFileV1(int BlockID, int Index, List<byte> File)
        {
            m_BlockID = BlockID;
            m_Index = Index;
            // The list is copied, so later changes to the caller's list do not reach this object;
            // a null File throws ArgumentNullException.
            m_File = new List<byte>(File);
        }
        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="ToCopy">Object to copy</param>
        public CBDTFileV1(CBDTFileV1 ToCopy)
        {
            // The byte list is not duplicated here: the new object refers to the same list as
            // ToCopy, so changing the bytes of one changes both.
            Copy(ToCopy);
        }
        /// <summary>
        /// Creates a copy of the object and passes it to the caller
        /// </summary>
        /// <param name="V1Obj">IBDTFileV1 interface of a copied object</param>
        public void Copy(out IBDTFileV1 V1Obj)
        {
            // Goes through the copy constructor, so the returned object shares this object's byte
            // list.
            V1Obj = new CBDTFileV1(this);
        }
        /// <summary>
        /// Copies an object to the caller's object
        /// </summary>
        /// <param name="V1Obj">IBDTFileV1 interface of object to copy</param>
        public void Copy(IBDTFileV1 V1Obj)
        {
            m_BlockID = V1Obj.BlockID;
            m_Index = V1Obj.Index;
            m_File = V1Obj.File;
        }
        /// <summary>
        /// BlockID
        /// </summary>
        public int BlockID
        {
            get { return m_BlockID; }
            set { m_BlockID = value; }
        }
        /// <summary>
        /// Index
        /// </summary>
        public int Index
        {
            get { return m_Index; }
            set { m_Index = value; }
        }
        /// <summary>
        /// The file
        /// </summary>
        public List<byte> File
        {
            // Returns the stored list itself, so callers can change the bytes in place.
            get { return m_File; }
            set { m_File = value; }
        }
    }
}
