/*
 * Wraps a BDT file's parsed variables with typed read and write access by variable name, and turns
 * the record chain back into bytes. Every read goes through TryGetCBDTData and converts the
 * variable's full byte list to an unsigned integer of the requested width. Every write updates an
 * existing variable in place, so no variable is ever created. BlockID, RecordID and
 * DataRepresentatonTypes read fixed variable names and give zero when the variable is missing.
 * SetAsHeadersOnly reads RecordID before it writes it back.
 */
namespace UnversionedData.BDT
{
    public abstract class CBDTFileParser : CBDTFile
    {
        /// <summary>
        /// Builds the new parser through CBDTFileParserInstantiator, then rebuilds the global
        /// variables. Each inner dictionary is new, and each array is passed through the
        /// CBDTDataDimensionedArray constructor. Adding or removing keys in the copy's globals
        /// therefore leaves the source's dictionaries unchanged.
        /// </summary>
        public static CBDTFileParser Copy(CBDTFileParser ToCopy)
        {
            CBDTFileParser ParserCopy = new CBDTFileParserInstantiator(ToCopy);

            foreach(System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.Dictionary<string, CBDTFile.CBDTDataDimensionedArray>> Iterate in ToCopy.m_GlobalVariables)
            {
                System.Collections.Generic.Dictionary<string, CBDTFile.CBDTDataDimensionedArray> NewDimension = new System.Collections.Generic.Dictionary<string, CBDTFile.CBDTDataDimensionedArray>();
                // The inner dictionary is registered before it is filled. Dictionary.Add throws if
                // the copy already holds this key.
                ParserCopy.m_GlobalVariables.Add(Iterate.Key, NewDimension);

                foreach(System.Collections.Generic.KeyValuePair<string, CBDTFile.CBDTDataDimensionedArray> Iterate2 in Iterate.Value)
                {
                    NewDimension.Add(Iterate2.Key, new CBDTFile.CBDTDataDimensionedArray(Iterate2.Value));
                }
            }

            return ParserCopy;
        }

        protected CBDTFileParser(ECMPlugin.Views.Interfaces.IObjectFactoryV1 ObjectCreator, ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1 Database): base(ObjectCreator, Database)
        {

        }

        /// <summary>
        /// Walks the record chain from the first node of m_BDTRecords and appends into a fresh
        /// list, so each call returns a separate list.
        /// </summary>
        public virtual System.Collections.Generic.List<byte> GetBDTFile()
        {
            System.Collections.Generic.List<byte> ReturnValue = new System.Collections.Generic.List<byte>();

            m_BDTRecords.GetBDTDatalinkFileFromFirstNode(ReturnValue);
            return ReturnValue;
        }

        /// <summary>
        /// Value stays 0 and the result is false when the name is not found. Otherwise all of the
        /// variable's bytes go to ListToUInt64 with the flag set to true.
        /// </summary>
        public virtual bool TryGetVariableAsQWord(string VariableName, out ulong Value)
        {
            bool ReturnValue = false;
            Value = 0;

            UnversionedData.BDT.CBDTFile.CBDTData variable;
            
            if (TryGetCBDTData(VariableName, out variable))
            {
                Value = (ulong)Common.CConversions.ListToUInt64(variable.GetAllData(), true);
                ReturnValue = true;
            }

            return ReturnValue;
        }
 
        public virtual bool TryGetVariableAsDWord(string VariableName, out uint Value)
        {
            bool ReturnValue = false;
            Value = 0;

            UnversionedData.BDT.CBDTFile.CBDTData variable;

            if (TryGetCBDTData(VariableName, out variable))
            {
                Value = (uint)Common.CConversions.ListToUInt32(variable.GetAllData(), true);
                ReturnValue = true;
            }

            return ReturnValue;
        }

        public virtual bool TryGetVariableAsWord(string VariableName, out ushort Value)
        {
            bool ReturnValue = false;
            Value = 0;

            UnversionedData.BDT.CBDTFile.CBDTData variable;

            if (TryGetCBDTData(VariableName, out variable))
            {
                Value = (ushort)Common.CConversions.ListToUInt16(variable.GetAllData(), true);
                ReturnValue = true;
            }

            return ReturnValue;
        }

        /// <summary>
        /// Unlike the wider reads, ListToByte takes no flag.
        /// </summary>
        public virtual bool TryGetVariableAsByte(string VariableName, out byte Value)
        {
            bool ReturnValue = false;
            Value = 0;

            UnversionedData.BDT.CBDTFile.CBDTData variable;

            if (TryGetCBDTData(VariableName, out variable))
            {
                Value = (byte)Common.CConversions.ListToByte(variable.GetAllData());
                ReturnValue = true;
            }


            return ReturnValue;
        }
        
        /// <summary>
        /// Returns true only when the variable exists. ByteLength is passed to Update along with
        /// the value, and a missing name changes nothing.
        /// </summary>
        public virtual bool TrySetVariableValue(string VariableName, ulong Value, int ByteLength)
        {
            bool ReturnValue = false;

            UnversionedData.BDT.CBDTFile.CBDTData variable;

            if (TryGetCBDTData(VariableName, out variable))
            {
                ReturnValue = true;
                variable.Update(Value, ByteLength);
            }


            return ReturnValue;
        }

        public virtual bool TrySetVariableValue(string VariableName, System.Collections.Generic.List<byte> Value)
        {
            bool ReturnValue = false;

            UnversionedData.BDT.CBDTFile.CBDTData variable;

            if (TryGetCBDTData(VariableName, out variable))
            {
                ReturnValue = true;
                variable.Update(Value);
            }

            return ReturnValue;
        }

        /// <summary>
        /// When Headers is true, the top bit of the record ID is set and written back as 4 bytes.
        /// For example, RecordID 5 becomes 0x80000005, and a second call leaves 0x80000005
        /// unchanged. HEADERS is then written over 8 bytes as 1 or 0. Passing false writes only 0
        /// to HEADERS and leaves the record ID as it is.
        /// </summary>
        public virtual void SetAsHeadersOnly(bool Headers)
        {
            uint headersup = 0;
            if (Headers)
            {
                headersup = 1;
                TrySetVariableValue(CBDTFile.RECORDID, 0x80000000 | RecordID, 4);
            }

            TrySetVariableValue(CBDTFile.HEADERS, headersup, 8);
        }

        /// <summary>
        /// A missing BLOCKID variable and a stored zero both read as 0, so callers cannot tell them
        /// apart.
        /// </summary>
        public uint BlockID
        {
            get 
            {
                uint ReturnValue;
                if (!TryGetVariableAsDWord(CBDTFile.BLOCKID, out ReturnValue))
                {
                    ReturnValue = 0;
                }
                return ReturnValue;
            }
        }

        public uint RecordID
        {
            get
            {
                uint ReturnValue;
                if (!TryGetVariableAsDWord(CBDTFile.RECORDID, out ReturnValue))
                {
                    ReturnValue = 0;
                }
                return ReturnValue;
            }
        }

        /// <summary>
        /// Read as an 8-byte value, unlike the 4-byte BlockID and RecordID.
        /// </summary>
        public ulong DataRepresentatonTypes
        {
            get
            {
                ulong ReturnValue;
                if (!TryGetVariableAsQWord(CBDTFile.DATAREPRESENTATIONTYPES, out ReturnValue))
                {
                    ReturnValue = 0;
                }
                return ReturnValue;
            }
        }

        protected override bool FileLoadParsing
        {
            get { return false; }
        }

        /// <summary>
        /// Empty override, so any errors reported here during parsing are dropped without trace.
        /// </summary>
        protected override void ParsingError(string Description, int Location, int Count)
        {

        }

        /// <summary>
        /// The exception passed in is discarded along with the description.
        /// </summary>
        protected override void ParsingError(string Description, System.Exception e, int Location, int Count)
        {

        }
    }
}
