/*
 * Shared base for the BDT transfer states: it holds the list of parsed BDT files and turns a
 * selection of them into fixed-size byte segments. A request is narrowed in two steps.
 * GetSubFileType builds a new list of copies that match a block ID. GetDataIndex then prunes that
 * list in place by record ID, or marks it headers-only. BuildMessageList writes a header from
 * BuildHeader, appends each file's bytes and cuts the stream into segments, and GetFileSize
 * reports their total length.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Common.States;
using UnversionedData.BDT;

namespace BDTManager
{
    public abstract class CBDTBase : CState
    {
        /// <summary>
        /// Reserved record selectors for GetDataIndex: AllData turns record filtering off, and
        /// AllHeaders keeps every record but switches each one to headers-only.
        /// </summary>
        public enum FileIndexes : uint {
            AllData = 0xffffffff,
            AllHeaders = 0xfffffffe
        }

        #region Attributes
        /// <summary>
        /// Files the derived states select from and send; the constructors that take a list store
        /// the caller's instance itself.
        /// </summary>
        protected BindingList<CBDTFileParser> m_BDTFiles;
        #endregion Attributes

        #region Construction
        /// <summary>
        /// Without a timeout argument, -1 is passed to the base state; every constructor sets
        /// m_BDTFiles before calling LoadQuickProgramStates.
        /// </summary>
        public CBDTBase(IStateManager Manager, BindingList<CBDTFileParser> BDTFiles)
            : base(Manager, -1)
        {
            m_BDTFiles = BDTFiles;
            LoadQuickProgramStates();
        }
        public CBDTBase(IStateManager Manager, BindingList<CBDTFileParser> BDTFiles, long Timeout)
            : base(Manager, Timeout)
        {
            m_BDTFiles = BDTFiles;
            LoadQuickProgramStates();
        }

        /// <summary>
        /// These two overloads start with an empty file list, so GetSubFileType on such a state
        /// finds nothing and returns false.
        /// </summary>
        public CBDTBase(IStateManager Manager)
            : base(Manager, -1)
        {
            m_BDTFiles = new BindingList<CBDTFileParser>();
            LoadQuickProgramStates();
        }
        public CBDTBase(IStateManager Manager, long Timeout)
            : base(Manager, Timeout)
        {
            m_BDTFiles = new BindingList<CBDTFileParser>();
            LoadQuickProgramStates();
        }
        #endregion Construction

        #region Methods
        /// <summary>
        /// Fills a new list from CBDTFileParser.Copy of each file, so the removals here and in
        /// GetDataIndex never shrink m_BDTFiles. For example, files with BlockID 5, 7, 5 and Type 5
        /// leave two entries and return true; no match returns false.
        /// </summary>
        protected virtual bool GetSubFileType(uint Type, out BindingList<CBDTFileParser> RetList)
        {
            int i = 0;
            RetList = new BindingList<CBDTFileParser>();

            foreach (CBDTFileParser file in m_BDTFiles)
            {
                RetList.Add(CBDTFileParser.Copy(file));
            }

            // The index advances only when an entry is kept, because RemoveAt shifts the next
            // entry into slot i.
            while (i < RetList.Count)
            {
                if (RetList[i].BlockID != Type)
                {
                    RetList.RemoveAt(i);
                }
                else
                {
                    i++;
                }
            }

            return RetList.Count>0;
        }
        /// <summary>
        /// Unlike GetSubFileType, this filters RetList in place. FileIndex 0xffffffff (AllData)
        /// leaves the list unchanged. AllHeaders keeps every entry and calls SetAsHeadersOnly on
        /// each. Any other value keeps only entries whose RecordID equals it, so 3 over RecordIDs
        /// 3, 4, 3 leaves two. Returns true when at least one entry remains; a null list throws.
        /// </summary>
        protected virtual bool GetDataIndex(uint FileIndex, BindingList<CBDTFileParser> RetList)
        {
            int i = 0;

            bool OnlyHeader = (FileIndex == (uint)FileIndexes.AllHeaders);
            if (RetList == null)
            {
                throw new ArgumentNullException("GetDataIndex - RetList cannot be null.");
            }

            if (FileIndex != 0xffffffff)
            {

                while (i < RetList.Count)
                {
                    if (!OnlyHeader && RetList[i].RecordID != FileIndex)
                    {
                        RetList.RemoveAt(i);
                    }
                    else
                    {
                        if (OnlyHeader)
                        {
                            RetList[i].SetAsHeadersOnly(OnlyHeader);
                        }
                        i++;
                    }
                }
            }

            return RetList.Count>0;
        }
        /// <summary>
        /// The stream is the header followed by each file's GetBDTFile bytes in list order. It is
        /// split into MaxDataLength-byte segments, and any remainder becomes a shorter last one:
        /// 700 bytes at 320 give 320, 320 and 60. BuildHeader always writes at least 13 bytes, so
        /// there is at least one segment even with no files. MaxDataLength must be positive, since
        /// zero makes the modulo throw.
        /// </summary>
        protected void BuildMessageList(BindingList<CBDTFileParser> BDTFiles, int MaxDataLength, out List<List<byte>> Messages)
        {
            Messages = new List<List<byte>>();

            List<byte> contentsList = new List<byte>();
            List<byte> currentMessage = new List<byte>(MaxDataLength);

            int i = 0;

            BuildHeader(BDTFiles, contentsList);

            for (int x = 0; x < BDTFiles.Count; x++)
            {
                contentsList.AddRange(BDTFiles[x].GetBDTFile());
            }

            for (i = 0; i < contentsList.Count; i++)
            {
                currentMessage.Add(contentsList[i]);
                // Count drops to zero after each Clear, so this fires exactly when the segment
                // reaches MaxDataLength bytes.
                if ((currentMessage.Count) % MaxDataLength == 0)
                {
                    // A copy is stored because currentMessage is cleared and reused right after.
                    Messages.Add(new List<byte>(currentMessage));
                    currentMessage.Clear();
                }
            }
            if (currentMessage.Count > 0)
            {
                Messages.Add(new List<byte>(currentMessage));
            }
        }

        /// <summary>
        /// Total bytes across all segments, header included; SendConnectionInitiation sends this as
        /// the file size.
        /// </summary>
        protected int GetFileSize(List<List<byte>> Messages)
        {
            int FileSize=0;

            for (int j = Messages.Count, i = 0; i < j; i++)
            {
                FileSize += Messages[i].Count;
            }

            return FileSize;
        }
        
        /// <summary>
        /// Clears the caller's list and refills it in this order: word 0xb100, two words of 0x0001,
        /// a manufacturer word, one count byte, that many data type bytes, then the file count as a
        /// 32-bit value. With no files the manufacturer stays 0xFFFF and the type list is empty,
        /// which gives the 13-byte minimum.
        /// </summary>
        protected void BuildHeader(BindingList<CBDTFileParser> BDTFiles, List<byte> Header)
        {
            if (Header == null)
            {
                Header = new List<byte>();
            }
            else
            {
                Header.Clear();
            }

            UInt16 ManufacturerID=0xFFFF;
            UInt64 DataTypes=0;

            List<Common.Enums.BDTDataTypes> DataList = new List<Common.Enums.BDTDataTypes>();
            Byte temp=0;

            if (BDTFiles.Count > 0)
            {
                // Only the first file supplies the manufacturer and the data types; its BlockID is
                // truncated to 16 bits.
                ManufacturerID = (UInt16)BDTFiles[0].BlockID;
                DataTypes = BDTFiles[0].DataRepresentatonTypes;
                // Takes one type per byte, starting from the low end, and skips values not defined
                // in BDTDataTypes. For example, 0x0302 yields 0x02 and then 0x03 if both are
                // defined. The loop stops once the remaining value is zero, so a zero byte is
                // tested only when a higher byte is set.
                while (DataTypes != 0)
                {
                    temp = (byte)(DataTypes & 0xFF);
                    if (Enum.IsDefined(typeof(Common.Enums.BDTDataTypes), (Common.Enums.BDTDataTypes)temp))
                    {
                        DataList.Add((Common.Enums.BDTDataTypes)temp);
                    }

                    DataTypes = DataTypes >> 8;
                }
            }

            Header.AddRange(Common.CConversions.UInt16ToList(0xb100, true));
            Header.AddRange(Common.CConversions.UInt16ToList(0x0001, true));
            Header.AddRange(Common.CConversions.UInt16ToList(0x0001, true));
            Header.AddRange(Common.CConversions.UInt16ToList(ManufacturerID, true));

            // The (byte) cast keeps only the low 8 bits of the type count.
            Header.Add((byte)(DataList.Count));
            for (int i = 0; i < DataList.Count; i++)
            {
                Header.Add((byte)DataList[i]);
            }

            Header.AddRange(Common.CConversions.UInt32ToList((uint)BDTFiles.Count, true));
        }
        #endregion Methods
    }
}
