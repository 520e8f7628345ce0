/*
 * Turns an XML description of binary record layouts into a tree of nodes for each BDTFile element,
 * then walks a copy of that tree to decode a byte list into named values and to write those values
 * back out as bytes. Parse orders the BDTFile elements so that headers and imported files are
 * built before the files that use them, builds each one, and keys every file that is not a stub by
 * the value of its BlockID record. While a tree is built, each node checks its attributes and
 * stores placeholder values, so expressions that name earlier variables can be evaluated before
 * any bytes exist. TryParse gives a fresh copy of the tree to a parser object, whose nodes consume
 * bytes in sibling order, advance one shared index and store what they read under a namespace, a
 * variable name and an index path. Errors go through ParsingError, which throws here unless a
 * derived class overrides it.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;
using System.Text;
using System.Text.RegularExpressions;
using UnversionedData.Parser;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;
using Common;
using Common.DataType;
using UnversionedData.Functions;

namespace UnversionedData.BDT
{
	#region CBDTFile
	/// <summary>
	/// Holds one parsed BDTFile element: its node tree, its variable store and the dictionary of
	/// files built before it. The same class serves two roles. As a template it is built from XML
	/// with placeholder values, and as a parser (through CBDTFileParserInstantiator) it runs a
	/// copied tree over real bytes.
	/// </summary>
	public class CBDTFile
	{
		#region Data

		#region Protected Internal Member Variables

		/// <summary>
		/// Files already built by Parse, keyed by document ID. This dictionary object is shared
		/// with Parse and with every copy, so an import node can find any file added before it.
		/// That is why the dependency sort must place imported files first.
		/// </summary>
		protected Dictionary<string, CBDTFile> m_BDTFiles;
		
		/// <summary>
		/// First node of the top-level sibling chain. Children hang off each node's ChildNode link.
		/// </summary>
		protected CBDTNode m_BDTRecords;

		/// <summary>
		/// The BDTFile element's ID attribute. It is the key in m_BDTFiles and the default
		/// namespace for top-level variables.
		/// </summary>
		protected string m_DocumentID;

        /// <summary>
        /// When true, a missing variable yields default data instead of an error, BlockID and
        /// RecordID are not required, and Parse leaves the file out of the BlockID dictionary.
        /// </summary>
        protected bool m_FileStub;

		/// <summary>
		/// Variable store: namespace, then variable name, then a dimensioned array indexed by the
		/// list-index path of the node that stored the value.
		/// </summary>
		protected Dictionary<string, Dictionary<string, CBDTDataDimensionedArray>> m_GlobalVariables;

		/// <summary>
		/// Set only while ParseXML runs, so that errors raised while the tree is built carry a
		/// position. ParseXML resets it to null at the end.
		/// </summary>
		protected XPathNavigator m_BDTNavigator;

        protected IObjectFactoryV1 m_ObjectCreator;
        protected IPluginDatabaseInterfaceV1 m_Database;

		#endregion

		#region Protected Member Nested Classes

		/// <summary>
		/// Nested subclass of the parser type. Being nested gives it access to CBDTFile's protected
		/// members, which it needs to copy the template's tree and settings into a new parser.
		/// </summary>
		protected class CBDTFileParserInstantiator : CBDTFileParser
		{
			/// <summary>
			/// Parses the whole byte list with a copied tree. Success requires every node to
			/// succeed and every byte to be consumed: with 10 bytes where the nodes consume only 8,
			/// the result is false. Parser is assigned even when the result is false.
			/// </summary>
			public static bool TryLoadFile(CBDTFile BDTFile, List<byte> FileToLoad, out CBDTFileParser Parser)
			{
				int Index = 0;
				Parser = new CBDTFileParserInstantiator(BDTFile);
				// Index starts at 0 and is advanced by each node through the ref parameter.
				bool Success = Parser.m_BDTRecords.ParseBDTDatalinkFileFromFirstNode( FileToLoad, ref Index );

				if ( Success )
				{
					// Trailing bytes that no node consumed turn a successful walk into a failure.
					if ( Index != FileToLoad.Count )
						Success = false;
				}

				return Success;
			}

			public CBDTFileParserInstantiator(CBDTFile BDTFile)
                : base(BDTFile.m_ObjectCreator, BDTFile.m_Database)
			{
				m_BDTFiles = BDTFile.m_BDTFiles;
				// The parser gets its own copy of the nodes because parsing rewires the tree:
				// imports drop failed children, lists replace their child with parsed copies, and
				// If nodes unlink their Else branches. Without the copy the template would change
				// after the first parse.
				m_BDTRecords = CBDTNode.Copy(BDTFile.m_BDTRecords, null, this);
				m_DocumentID = BDTFile.m_DocumentID;
				m_FileStub = BDTFile.m_FileStub;
			}
		}

		/// <summary>
		/// A jagged array of any depth. Leaf values sit in m_Data at the last index of a path, and
		/// deeper levels sit in m_ArrayOfBDTData. Because the two lists are separate, path [2] and
		/// path [2,0] use different storage and do not overwrite each other.
		/// </summary>
		protected class CBDTDataDimensionedArray
		{
            private List<CBDTDataDimensionedArray> m_ArrayOfBDTData;
            private List<CBDTData> m_Data;

			public CBDTDataDimensionedArray()
			{
                m_ArrayOfBDTData = new List<CBDTDataDimensionedArray>();
				m_Data = new List<CBDTData>();
			}

			/// <summary>
			/// Deep copy: each nested array and each CBDTData is copied, so a copied file can
			/// change its variables without touching the source file.
			/// </summary>
			public CBDTDataDimensionedArray(CBDTDataDimensionedArray ToCopy)
			{
				m_ArrayOfBDTData = new List<CBDTDataDimensionedArray>( ToCopy.m_ArrayOfBDTData.Count );
				m_Data = new List<CBDTData>( ToCopy.m_Data.Count );

                for (int Index = 0; Index < ToCopy.m_ArrayOfBDTData.Count; ++Index)
                    m_ArrayOfBDTData.Add(new CBDTDataDimensionedArray(ToCopy.m_ArrayOfBDTData[Index]));

                for (int Index = 0; Index < ToCopy.m_Data.Count; ++Index)
					m_Data.Add( new CBDTData( ToCopy.m_Data[Index] ) );
			}

			/// <summary>
			/// Stores a value at the index path, growing every level as needed. A null Indexes
			/// throws; an empty array reaches RecursiveSetData with an empty queue.
			/// </summary>
			public void SetData( CBDTData BDTData, params int[] Indexes )
			{
				if ( Indexes == null )
				{
					throw new ArgumentNullException( "CBDTDataDimensionedArray::GetDataAt - params int[] Indexes" );
				}

				RecursiveSetData( BDTData, new Queue<int>( Indexes ) );
			}

			/// <summary>
			/// Returns false when any index on the path is outside the current lists or when no
			/// index is given. A slot that was padded during an earlier SetData returns true with a
			/// null Data.
			/// </summary>
			public bool GetDataAt( out CBDTData Data, params int[] Indexes )
			{
				bool Success = false;

				if ( Indexes == null )
				{
					throw new ArgumentNullException( "CBDTDataDimensionedArray::GetDataAt - params int[] Indexes" );
				}

				Success = RecursiveGetData( new Queue<int>( Indexes ), out Data );

				return Success;
			}

			/// <summary>
			/// Gives direct access to the next level down. This is the nested-array list, not the
			/// leaf data list.
			/// </summary>
			public CBDTDataDimensionedArray this[int Index]
			{
				get
				{
					if ( Index < 0 || Index >= m_ArrayOfBDTData.Count )
					{
						throw new ArgumentOutOfRangeException( "CBDTDataDimensionedArray::this[] - Index must be between 0 and the size of the list." );
					}

					return m_ArrayOfBDTData[ Index ];
				}
			}

			/// <summary>
			/// Same lookup as GetDataAt with the value thrown away. A padded null slot still counts
			/// as present.
			/// </summary>
			public bool ContainsDataAt( params int[] Indexes )
			{
				CBDTData Data;

				if ( Indexes == null )
				{
					throw new ArgumentNullException( "CBDTDataDimensionedArray::GetDataAt - params int[] Indexes" );
				}

				return RecursiveGetData( new Queue<int>( Indexes ), out Data );
			}

			/// <summary>
			/// Consumes one index per level. One index left reads a leaf, more than one descends a
			/// level, and none gives false. Example: path [1,3] returns
			/// m_ArrayOfBDTData[1].m_Data[3] when both indexes are in range.
			/// </summary>
			protected bool RecursiveGetData( Queue<int> Indexes, out CBDTData Data )
			{
				bool Success = false;
				int Index = 0;
				Data = null;

				if ( Indexes.Count == 1 )
				{
					Index = Indexes.Dequeue();

					if ( Index >= 0 && Index < m_Data.Count )
					{
						Data = m_Data[ Index ];
						Success = true;
					}
				}
				else if ( Indexes.Count > 1 )
				{
					Index = Indexes.Dequeue();

					if ( Index >= 0 && Index < m_ArrayOfBDTData.Count )
						return m_ArrayOfBDTData[ Index ].RecursiveGetData( Indexes, out Data );
				}

				return Success;
			}

			/// <summary>
			/// The last index writes a leaf and earlier indexes descend, creating levels on the
			/// way. An empty queue takes the else branch, where Dequeue throws
			/// InvalidOperationException.
			/// </summary>
			protected void RecursiveSetData( CBDTData BDTData, Queue<int> ListOfIndexes)
			{
				int Index = 0;

				if ( ListOfIndexes.Count == 1 )
				{
					Index = ListOfIndexes.Dequeue();

					// Adds one null per pass until the list has Index + 1 entries. Example: with 2
					// entries and Index 4, entries 2 and 3 become null and entry 4 gets the value.
					for ( int Count = 0; Count <= Index; ++Count )
						if ( m_Data.Count <= Index )
							m_Data.Add( null );

					m_Data[ Index ] = BDTData;
				}
				else
				{
					Index = ListOfIndexes.Dequeue();
					// Same padding for levels. Missing levels become empty arrays so that the
					// recursive call always has an object to descend into.
					for (int Count = 0; Count <= Index; ++Count)
						if (m_ArrayOfBDTData.Count <= Index)
							m_ArrayOfBDTData.Add(new CBDTDataDimensionedArray());

					m_ArrayOfBDTData[Index].RecursiveSetData(BDTData, ListOfIndexes);
				}
			}
		}

		/// <summary>
		/// A tagged value. m_DataType decides how m_Data (or m_pData for IntPointer) is cast
		/// whenever bytes or a copy are needed.
		/// </summary>
		protected class CBDTData
		{
			/// <summary>
			/// Values start at 1. ListData is the plain byte-list case that expressions and
			/// constants produce.
			/// </summary>
			public enum BDTDataType
			{
				GIDEncoding = 1,
				GIDData,
				ListData,
				CDLPID,
				CDLPIDData,
				IntPointer
			}

			private object m_Data;
			private BDTDataType m_DataType;
			/// <summary>
			/// Only IntPointer uses this. The pointed-to int is read each time GetAllData runs, so
			/// the value follows whatever the pointer's target holds at that moment.
			/// </summary>
			private unsafe int* m_pData;

            /// <summary>
            /// Builds placeholder values for each type. Templates use them for data types, and stub
            /// files use them for missing variables. ListData and IntPointer fall to the default
            /// branch, which wraps DefaultValue as a one-byte-length list.
            /// </summary>
            public static CBDTData GetDefaultData(BDTDataType DataType, CBDTFile File, int DefaultValue)
            {
                CBDTData DefaultData = null;

                switch (DataType)
                {
                    case CBDTData.BDTDataType.GIDEncoding:
                        // A GID placeholder with encoding 0 and no encoding bytes.
                        DefaultData = new CBDTData(new CGID(0, new List<byte>(), File.m_Database));
                        break;

                    case CBDTData.BDTDataType.GIDData:
                        {
                            // The default value becomes a single byte that is decoded against an
                            // empty GID.
                            List<byte> Bytes = new List<byte>(1);
                            Bytes.Add((byte)DefaultValue);
                            CGIDData GIDData;
                            CGIDData.TryGetGIDData(Bytes, 0, new CGID(0, new List<byte>(), File.m_Database), out GIDData);
                            DefaultData = new CBDTData(GIDData);
                        }
                        break;

                    case CBDTData.BDTDataType.CDLPID:
                        {
                            IPIDBaseV1 PIDBase = File.m_ObjectCreator.CreateObject<IPIDBaseV1, byte>((byte)DefaultValue);
                            DefaultData = new CBDTData(PIDBase, false);
                            break;
                        }

                    case CBDTData.BDTDataType.CDLPIDData:
                        {
                            // A PID object created from 0, with DefaultValue added to it as its
                            // only data byte.
                            IPIDBaseV1 PIDBase = File.m_ObjectCreator.CreateObject<IPIDBaseV1, byte>((byte)0);
                            PIDBase.Add((byte)DefaultValue);
                            DefaultData = new CBDTData(PIDBase, true);
                            break;
                        }

                    default:
                        DefaultData = new CBDTData((ulong)DefaultValue, 1);
                        break;
                }

                return DefaultData;
            }

			/// <summary>
			/// Used by the Peek node to expose the parse position as a variable without copying the
			/// int.
			/// </summary>
			public unsafe CBDTData( int* Data )
			{
				m_DataType = BDTDataType.IntPointer;
				m_pData = Data;
			}

			/// <summary>
			/// Byte lengths above 8 are limited to 8, the size of a ulong. The value is stored as a
			/// byte list, so later reads see ListData.
			/// </summary>
			public CBDTData( ulong Data, int ByteLength )
			{
				if ( ByteLength > 8 )
					ByteLength = 8;

				m_DataType = BDTDataType.ListData;
				m_Data = CConversions.UInt64ToList( Data, false, ByteLength );
			}

			/// <summary>
			/// Converts the hex text to a byte list once, at construction.
			/// </summary>
			public CBDTData( string Data )
			{
				m_DataType = BDTDataType.ListData;
				m_Data = HelperFunctions.HexStringToByteList( Data );
			}

			public CBDTData( CGIDData Data )
			{
				m_DataType = BDTDataType.GIDData;
				m_Data = Data;
			}

			public CBDTData( CGID Data )
			{
				m_DataType = BDTDataType.GIDEncoding;
				m_Data = Data;
			}

			/// <summary>
			/// The same PID interface backs two types. PIDData selects CDLPIDData (the PID's data
			/// bytes), and false selects CDLPID (the PID's identifier list).
			/// </summary>
			public CBDTData( IPIDBaseV1 Data, bool PIDData )
			{
				if ( PIDData )
					m_DataType = BDTDataType.CDLPIDData;
				else
					m_DataType = BDTDataType.CDLPID;

                m_Data = Data;
			}

            public CBDTData(List<byte> Data)
			{
				m_DataType = BDTDataType.ListData;
				m_Data = Data;
			}

			/// <summary>
			/// Changes both type and value in place. Everything holding this object, such as the
			/// variable store, sees the new value. An IntPointer value becomes a plain byte list
			/// after this call.
			/// </summary>
			public void Update( ulong Data, int ByteLength )
			{
				if ( ByteLength > 8 )
					ByteLength = 8;

				m_DataType = BDTDataType.ListData;
				m_Data = CConversions.UInt64ToList( Data, false, ByteLength );
			}

			public void Update( string Data )
			{
				m_DataType = BDTDataType.ListData;
				m_Data = HelperFunctions.HexStringToByteList( Data );
			}

			public void Update( CGID Data )
			{
				m_DataType = BDTDataType.GIDEncoding;
				m_Data = Data;
			}

			public void Update( CGIDData Data )
			{
				m_DataType = BDTDataType.GIDData;
				m_Data = Data;
			}

            public void Update(IPIDBaseV1 Data, bool PIDData)
			{
				if ( PIDData )
					m_DataType = BDTDataType.CDLPIDData;
				else
					m_DataType = BDTDataType.CDLPID;

				m_Data = Data;
			}

            public void Update(List<byte> Data)
			{
				m_DataType = BDTDataType.ListData;
				m_Data = Data;
			}

			/// <summary>
			/// Deep-copies the value for each type in the switch, so the copy and the source can be
			/// updated separately.
			/// </summary>
			public CBDTData( CBDTData ToCopy )
			{
				m_DataType = ToCopy.m_DataType;
				m_Data = null;
                IPIDBaseV1 PID;

				switch ( m_DataType )
				{
					case BDTDataType.ListData:
                        m_Data = new List<byte>((List<byte>)(ToCopy.m_Data));
						break;

					case BDTDataType.GIDEncoding:
						m_Data = new CGID( (CGID)ToCopy.m_Data );
						break;

					case BDTDataType.GIDData:
						m_Data = new CGIDData( (CGIDData)ToCopy.m_Data );
						break;

					case BDTDataType.CDLPID:
                        (((IPIDBaseV1)ToCopy.m_Data)).Copy(out PID);
                        m_Data = PID;
						break;

					case BDTDataType.CDLPIDData:
                        (((IPIDBaseV1)ToCopy.m_Data)).Copy(out PID);
                        m_Data = PID;
						break;
				}
			}

			/// <summary>
			/// Length in bytes of the encoded value, computed through GetAllData on each call.
			/// </summary>
			public int Length
			{
                get
                {
                    return GetAllData().Count;
                }
			}

			public BDTDataType DataType
			{
				get
				{
					return m_DataType;
				}
			}

			public object Data
			{
				get
				{
					return m_Data;
				}
			}

			/// <summary>
			/// Gives the value as "0x" followed by its bytes in hex. ParseFunctions and
			/// ReplaceVariablesWithValues splice this text into expressions in place of calls and
			/// variable references.
			/// </summary>
			public override string ToString()
			{
				return "0x" + HelperFunctions.ByteListToHexString( GetAllData() );
			}

            /// <summary>
            /// Returns the bytes for the current type. For ListData it returns the stored list
            /// itself, not a copy, so changes to the result change the variable. A null result,
            /// such as a ListData holding null, throws ArgumentException.
            /// </summary>
            public unsafe List<byte> GetAllData()
			{
                List<byte> Data = null;

				switch ( m_DataType )
				{
					case BDTDataType.ListData:
                        Data = (List<byte>)m_Data;
						break;

					case BDTDataType.GIDEncoding:
                        Data = ((CGIDEncoding)(CGID)m_Data).Encoding;
						break;

					case BDTDataType.GIDData:
						Data =  ((CGIDData)m_Data).GetAllData();
						break;

					case BDTDataType.CDLPID:
                        Data = ((IPIDBaseV1)m_Data).GetPIDList( false );
						break;

					case BDTDataType.CDLPIDData:
						Data = ((IPIDBaseV1)m_Data).GetAllData();
						break;

					case BDTDataType.IntPointer:
                        // The byte count is half the hex digit count, rounded up. Example: 300 has
                        // floor(log16 300) + 1 = 3 hex digits, which gives 2 bytes. A value of 0
                        // uses 1 byte because the log of zero is undefined.
                        Data = CConversions.UInt64ToList((ulong)*(m_pData), false, *(m_pData) == 0 ? 1 : (int)Math.Ceiling((Math.Floor(Math.Log(*(m_pData), 16)) + 1) / 2.0));
						break;
				}

				if ( Data == null )
					throw new ArgumentException( "CBDTData::GetAllData - Unknown data type." );

				return Data;
			}

            /// <summary>
            /// Prefix of the value, limited to its length. Example: for 4 bytes, Length 2 gives the
            /// first two bytes and Length 9 gives all four. A negative Length makes GetRange throw.
            /// </summary>
            public List<byte> GetAllData(int Length)
            {
                List<byte> Data = GetAllData();
                if (Length > Data.Count)
                    Length = Data.Count;

                Data = Data.GetRange(0, Length);
                return Data;
            }
		}
		
		/// <summary>
		/// Base of the layout tree, linked as first child and next sibling. Each node carries the
		/// namespace it stores variables in and a list-index path that places its values in the
		/// dimensioned arrays.
		/// </summary>
		protected abstract class CBDTNode
		{
			protected CBDTNode m_ChildNode;
			protected CBDTNode m_ParentNode;
			protected CBDTNode m_PreviousSiblingNode;
			protected CBDTNode m_NextSiblingNode;
			protected CBDTFile m_BDTFile;
			protected string m_Namespace;
			/// <summary>
			/// One entry per list level enclosing the node. The entry at a list's depth is the
			/// iteration number set by RecursiveSetListIndex.
			/// </summary>
			protected List<int> m_ListIndex = new List<int>();

			/// <summary>
			/// Creates a node of the same subclass holding only its own fields. Tree links are left
			/// null so that RecursiveCopy can rewire them.
			/// </summary>
			protected abstract CBDTNode Copy();

			/// <summary>
			/// Copies fields but clears every link. The list index is duplicated so that later
			/// changes to one node's path do not reach the other node.
			/// </summary>
			public CBDTNode( CBDTNode CopyNode )
			{
				m_ParentNode = null;
				m_PreviousSiblingNode = null;
				m_NextSiblingNode = null;
				m_ChildNode = null;

				m_BDTFile = CopyNode.m_BDTFile;
				m_Namespace = CopyNode.m_Namespace;
				m_ListIndex = new List<int>( CopyNode.m_ListIndex );
			}

			/// <summary>
			/// Derives the list-index path from the node just before it in XML order. A first child
			/// inherits its parent's path (with a 0 appended under a list), a later sibling copies
			/// its previous sibling, and a top-level first node starts at [0]. Example: children of
			/// a list node whose path is [0] start at [0,0].
			/// </summary>
			public CBDTNode( CBDTFile BDTFile, CBDTNode ParentNode, CBDTNode ChildNode, CBDTNode PreviousSiblingNode, CBDTNode NextSiblingNode, string Namespace)
			{
				CBDTNode LastNode = null;
				bool IsListNode = false;

				m_BDTFile = BDTFile;

				m_ParentNode = ParentNode;
				m_ChildNode = ChildNode;
				m_PreviousSiblingNode = PreviousSiblingNode;
				m_NextSiblingNode = NextSiblingNode;
				m_Namespace = Namespace;

				if ( PreviousSiblingNode == null && ParentNode != null )
				{
					LastNode = ParentNode;

					if ( ParentNode is CBDTListNode )
						IsListNode = true;

				}
				else if ( PreviousSiblingNode != null )
					LastNode = PreviousSiblingNode;

				if ( LastNode == null )
				{
					m_ListIndex = new List<int>();
					m_ListIndex.Add( 0 );
				}
				else
				{
					m_ListIndex = new List<int>( LastNode.m_ListIndex );

					if ( IsListNode )
						m_ListIndex.Add( 0 );
				}
			}

			/// <summary>
			/// Copies FromCopy together with all siblings after it and their subtrees, attaching
			/// the first copy to Parent. Every copied node is moved to BDTFile, so its lookups use
			/// that file's variables.
			/// </summary>
			public static CBDTNode Copy( CBDTNode FromCopy, CBDTNode Parent, CBDTFile BDTFile )
			{
				return RecursiveCopy( FromCopy, BDTFile, Parent, null );
			}

			/// <summary>
			/// Handles a variable that no lookup found. A file that is not a stub reports a
			/// ParsingError (which throws here), and a stub gets default data of the requested type
			/// built with value 8. A ParsingError override that returns leaves the result null.
			/// </summary>
			protected CBDTData VariableNotFoundError(CBDTVariable Variable, CBDTData.BDTDataType DataType)
			{
				CBDTData DefaultData = null;

				if (!m_BDTFile.m_FileStub)
				{
					string Message;

					if (!string.IsNullOrEmpty(Variable.Namespace))
						Message = "Variable " + Variable.Namespace + "." + Variable.VariableName + " not found in variable list.";
					else
						Message = "Variable " + Variable.VariableName + " not found in variable list.";

                    Message += string.Format(" A {0} was expected.", DataType.ToString());
					m_BDTFile.ParsingError(Message,0,0);
				}
				else
					DefaultData = CBDTData.GetDefaultData(DataType, m_BDTFile, 8);

				return DefaultData;
			}

			/// <summary>
			/// Recursion follows both the child link and the next-sibling link, so its depth grows
			/// with the length of sibling chains as well as with nesting.
			/// </summary>
			protected static CBDTNode RecursiveCopy( CBDTNode FromCopy, CBDTFile BDTFile, CBDTNode ParentNode, CBDTNode PreviousSibling )
			{
				CBDTNode ToNode;

				if ( FromCopy == null )
					return null;

				ToNode = FromCopy.Copy();

				ToNode.m_ParentNode = ParentNode;
				ToNode.m_PreviousSiblingNode = PreviousSibling;
				ToNode.m_BDTFile = BDTFile;
				ToNode.m_Namespace = FromCopy.m_Namespace;
				ToNode.m_ListIndex = new List<int>( FromCopy.m_ListIndex );

				if ( FromCopy.m_ChildNode != null )
					ToNode.m_ChildNode = RecursiveCopy( FromCopy.m_ChildNode, BDTFile, ToNode, null );

				// The next sibling keeps the same parent, and this copy becomes its previous
				// sibling.
				ToNode.m_NextSiblingNode = RecursiveCopy( FromCopy.m_NextSiblingNode, BDTFile, ParentNode, ToNode );

				return ToNode;
			}

			/// <summary>
			/// Sets entry Index of the path on this node, on its whole subtree and on every
			/// following sibling, padding shorter paths with zeros first. Example: path [0] with
			/// Index 1 and Value 3 becomes [0,3].
			/// </summary>
			public void RecursiveSetListIndex( int Index, int Value )
			{
				CBDTNode NextSibling = m_NextSiblingNode;

				while ( m_ListIndex.Count <= Index )
					m_ListIndex.Add( 0 );
					
				m_ListIndex[ Index ] = Value;

				if ( m_ChildNode != null )
					m_ChildNode.RecursiveSetListIndex( Index ,Value );

				while ( NextSibling != null )
				{
					NextSibling.RecursiveSetListIndex( Index, Value );
					NextSibling = NextSibling.m_NextSiblingNode;
				}

			}

			/// <summary>
			/// Gives this node, its subtree and its following siblings one namespace. Imports use
			/// it so that copied records store variables under the importing namespace.
			/// </summary>
			public void RecursiveSetNamespace( string Namespace )
			{
				CBDTNode NextSibling = m_NextSiblingNode;

				m_Namespace = Namespace;
				
				if ( m_ChildNode != null )
					m_ChildNode.RecursiveSetNamespace( Namespace );

				while ( NextSibling != null )
				{
					NextSibling.RecursiveSetNamespace( Namespace );
					NextSibling = NextSibling.m_NextSiblingNode;
				}
			}

			/// <summary>
			/// On success the navigator moves back to the element. When the attribute is missing,
			/// MoveToAttribute leaves the navigator where it was.
			/// </summary>
			protected bool TryGetNameSpaceNode( XPathNavigator CurNode, out string Namespace )
			{
				bool Success = false;
				Namespace = null;

				if ( CurNode.MoveToAttribute( "Namespace", "" ) )
				{
					Success = true;
					Namespace = CurNode.Value;
					CurNode.MoveToParent();
				}

				return Success;
			}

			public CBDTFile BDTFile
			{
				get
				{
					return m_BDTFile;
				}
				set
				{
					m_BDTFile = value;
				}
			}

			public CBDTNode ChildNode
			{
				get
				{
					return m_ChildNode;
				}
				set
				{
					m_ChildNode = value;
				}
			}

			public CBDTNode ParentNode
			{
				get
				{
					return m_ParentNode;
				}
				set
				{
					m_ParentNode = value;
				}
			}

			public CBDTNode PreviousSiblingNode
			{
				get
				{
					return m_PreviousSiblingNode;
				}
				set
				{
					m_PreviousSiblingNode = value;
				}
			}

			public CBDTNode NextSiblingNode
			{
				get
				{
					return m_NextSiblingNode;
				}
				set
				{
					m_NextSiblingNode = value;
				}
			}

			public string Namespace
			{
				get
				{
					return m_Namespace;
				}

				set
				{
					m_Namespace = value;
				}
			}

			public List<int> ListIndex
			{
				get
				{
					return m_ListIndex;
				}
			}

			/// <summary>
			/// The loop condition runs before the step, and the step parses the current node before
			/// moving on. Parsing stops at the first failure. The next-sibling link is read only
			/// after a node has parsed, so links that the node rewrote (If skipping Else branches,
			/// List chaining copies) take effect in this same walk.
			/// </summary>
			public bool ParseBDTDatalinkFileFromFirstNode( List<byte> BDTFile, ref int CurIndex )
			{
				bool Success = true;

				for ( CBDTNode CurNode = this; CurNode != null && Success != false ; Success = CurNode.ParseBDTDatalinkFile( BDTFile, ref CurIndex ), CurNode = CurNode.m_NextSiblingNode )
					;

				return Success;
			}

			/// <summary>
			/// Write-back walks the current sibling chain. After a parse, that chain holds only the
			/// nodes the parse kept.
			/// </summary>
			public virtual void GetBDTDatalinkFileFromFirstNode( List<byte> BDTFile )
			{
				for ( CBDTNode CurNode = this; CurNode != null; CurNode = CurNode.m_NextSiblingNode )
					CurNode.GetBDTDatalinkFile( BDTFile );
			}

			/// <summary>
			/// Nodes that read no bytes of their own, such as Operation and Fail, keep this empty
			/// default and add nothing on write-back.
			/// </summary>
			public virtual void GetBDTDatalinkFile( List<byte> BDTFile)
			{
			}

            public abstract bool ParseBDTDatalinkFile(List<byte> BDTFile, ref int CurIndex);

			/// <summary>
			/// Text of 8 characters or fewer, or text with an operator, is evaluated as a number
			/// and encoded in the fewest bytes, and anything else is read as hex digits. Example: a
			/// result of 4660 has 4 hex digits and becomes 2 bytes, and a result of 0 becomes 1
			/// byte.
			/// </summary>
			protected IByteDataV1 ParseValueAsArray( string ToBeParsed )
			{
				string ValueToParse = ReplaceVariablesWithValues( ToBeParsed );
				IByteDataV1 ByteArray = null;
                List<byte> Bytes = new List<byte>();

				try
				{
					int NumberOfOperators = 0;

					//Test for expression.
					if ( ValueToParse.Length <= 8 || ExpressionParser.ContainsOperator( ValueToParse, out NumberOfOperators ) ) //If there is an operator it must be an expression
					{
						ulong ExpressionValue = (ulong)( Math.Round( ExpressionParser.CalculateExpression( ValueToParse ), MidpointRounding.AwayFromZero ) );

						if ( ExpressionValue == 0 ) //Expression was converted incorrectly.  So forcing ulong value to be a byte value for data compare.
                            Bytes = CConversions.UInt64ToList(ExpressionValue, false, 1);
						else
                            Bytes = CConversions.UInt64ToList(ExpressionValue, false, (int)Math.Ceiling((Math.Floor(Math.Log(ExpressionValue,16)) + 1)/2.0));
					}
					else
					{
						Bytes = HelperFunctions.HexStringToByteList( ValueToParse );
					}
				}
				catch ( Exception e )
				{
					// ParsingError throws here. A derived override that returns leaves Bytes as it
					// was before the failing step, which is initially an empty list.
					m_BDTFile.ParsingError( string.Format( "Value expected to be an array: {0}", ToBeParsed ), e, 0, 0 );
				}

				ByteArray = m_BDTFile.m_ObjectCreator.CreateObject<IByteDataV1,List<byte>>( Bytes );
				
				return ByteArray;
			}

			/// <summary>
			/// Variables and function calls are replaced with values first, then the expression is
			/// evaluated and rounded half away from zero, so 2.5 gives 3.
			/// </summary>
			protected ulong ParseValueAsUnsigned( string ToBeParsed )
			{
				string ValueToParse = ReplaceVariablesWithValues( ToBeParsed );
				ulong ValueToReturn = 0;

				try
				{
					//Expression.
					ValueToReturn = (ulong)( Math.Round( ExpressionParser.CalculateExpression( ValueToParse ), MidpointRounding.AwayFromZero ) );
				}
				catch(Exception e)
				{
					m_BDTFile.ParsingError( "Calculation Error.", e , 0, 0);
				}
				
				return ValueToReturn;
			}

            protected bool ParseValueAsBoolean(string ToBeParsed)
			{
				string ValueToParse = ReplaceVariablesWithValues( ToBeParsed );
				bool ValueToReturn = false;

				try
				{
					//Expression.
					ValueToReturn = ( ExpressionParser.CalculateExpression( ValueToParse ) == 0 ) ? false : true;
				}
				catch(Exception e)
				{
					m_BDTFile.ParsingError( "Calculation Error.", e , 0, 0);
				}
				
				return ValueToReturn;
			}

            /// <summary>
            /// The text must contain exactly one variable, and that variable must hold a CDLPID. A
            /// missing variable goes through VariableNotFoundError, which gives a default PID in
            /// stub files. The PID object itself is returned, not a copy.
            /// </summary>
            protected IPIDBaseV1 ParseValueAsPID(string ToBeParsed)
			{
				CBDTData BDTData = null;
				List<CBDTVariable> VariableList;

				FindVariablesInString( ToBeParsed, out VariableList );

				if ( VariableList.Count != 1 )
				{
					m_BDTFile.ParsingError( "Expression " + ToBeParsed + " expected to contain only one variable.  The one variable must be a PID.", 0, 0 );
				}

				if ( !GetVariable( VariableList[0], out BDTData ) )
				{
					BDTData = VariableNotFoundError( VariableList[0], CBDTData.BDTDataType.CDLPID );
				}

				if ( BDTData.DataType != CBDTData.BDTDataType.CDLPID )
				{
					m_BDTFile.ParsingError( "Variable " + ToBeParsed + " is not a PID.", 0, 0 );
				}

				return (IPIDBaseV1)BDTData.Data;
			}

			/// <summary>
			/// Same rule as ParseValueAsPID, but the variable must hold a GID encoding.
			/// </summary>
			protected CGID ParseValueAsGID( string ToBeParsed )
			{
				CBDTData BDTData = null;
				List<CBDTVariable> VariableList;

				FindVariablesInString( ToBeParsed, out VariableList );

				if ( VariableList.Count != 1 )
				{
					m_BDTFile.ParsingError( "Expression " + ToBeParsed + " expected to contain only one variable.  The one variable must be a GID." , 0, 0);
				}

				if ( !GetVariable( VariableList[0], out BDTData ) )
				{
					BDTData = VariableNotFoundError( VariableList[0], CBDTData.BDTDataType.GIDEncoding );
				}

				if ( BDTData.DataType != CBDTData.BDTDataType.GIDEncoding )
				{
					m_BDTFile.ParsingError( "Variable " + ToBeParsed + " is not a GID.", 0, 0 );
				}

				return (CGID)BDTData.Data;
			}

			protected static Regex Functions = new Regex(@"\s*(?<FunctionName>[A-Za-z]+)\s*\(\s*((?<Parameters>0[x|X][0-9A-Fa-f]+|[0-9]+|@[0-9A-Za-z]+|true|false)(\s*,\s*(?<Parameters>0[x|X][0-9A-Fa-f]+|[0-9]+|@[0-9A-Za-z]+|true|false))*)?\s*\)", RegexOptions.IgnoreCase | RegexOptions.Compiled);

			protected static string m_GETWORDFUNCTION = "GetWORD";

			/// <summary>
			/// Evaluates a matched call. GetWORD is the only name handled, and the comparison is
			/// case-sensitive even though the pattern ignores case, so a call spelled getword
			/// matches the pattern but is reported as unrecognized. The result is a 2-byte value.
			/// </summary>
			protected CBDTData ExecuteFunction( string FunctionName, List<string> Parameters )
			{
				CBDTData ReturnData = null;
				
				if ( FunctionName == m_GETWORDFUNCTION )
				{
					if ( Parameters.Count < 2 || Parameters.Count > 3 )
					{
						m_BDTFile.ParsingError( string.Format( "Function: {0} is expected to contain 2 or 3 parameters.", FunctionName ), 0,0 );
					}
					else
					{
						//GetWORD( array, index, bigendian=false )
						IByteDataV1 Array = ParseValueAsArray( Parameters[0] );
						// The index parameter may be any expression. It is evaluated like other
						// unsigned values and then cast to int.
						int Index = (int)ParseValueAsUnsigned( Parameters[1] );
						bool BigEndian = false;

						if ( Parameters.Count == 3 )
							if ( ParseValueAsBoolean( Parameters[2] ) )
								BigEndian = true;

						// Index equal to or greater than the array's count is reported before
						// GetWORD is called.
						if ( Index >= Array.Count )
						{
							m_BDTFile.ParsingError( string.Format( "Function: {0}.  Index outside bounds of the array.", FunctionName ), 0, 0 );
						}

                        ReturnData = new CBDTData((ulong)Array.GetWORD(Index, BigEndian), 2);
					}
				}
				else
				{
					m_BDTFile.ParsingError( string.Format( "Function {0} is not a recognized function.", FunctionName ), 0, 0 );
				}

				return ReturnData;
			}

			/// <summary>
			/// Replaces each function call with the "0x…" text of its result. Example: a
			/// 14-character call replaced by 6 characters moves every later match 8 characters to
			/// the left, which Offset accounts for.
			/// </summary>
			protected string ParseFunctions( string ToBeParsed )
			{
				if ( ToBeParsed.Contains( "(" ) && ToBeParsed.Contains( ")" ) )
				{
					int Offset = 0;
					foreach ( Match Function in Functions.Matches( ToBeParsed ) )
					{
						string FunctionName;
						CaptureCollection Params;
                        List<string> Parameters = new List<string>();
						CBDTData ReplaceString;

                        Parameters.Clear();

						FunctionName = Function.Groups[ "FunctionName" ].Value;
						Params = Function.Groups[ "Parameters" ].Captures;

						foreach ( Capture Param in Params )
						{
							Parameters.Add( Param.Value );
						}

						ReplaceString = ExecuteFunction( FunctionName, Parameters );

						// The match positions refer to the original input. Because the replacement
						// text can differ in length, Offset moves each later match by the length
						// change of the earlier ones.
						ToBeParsed = ToBeParsed.Remove( Function.Index + Offset, Function.Length );
						ToBeParsed = ToBeParsed.Insert( Function.Index + Offset, ReplaceString.ToString() );
						Offset += ReplaceString.ToString().Length - Function.Length;
					}
				}

				return ToBeParsed;
			}

			protected string ReplaceVariablesWithValues( string ToBeParsed )
			{
				string NewParsedString = ToBeParsed;
				CBDTData Value;
				bool OriginalVariableFound = true;
                List<CBDTVariable> VariableList;
				int Offset = 0;

				NewParsedString = ParseFunctions( NewParsedString );
				FindVariablesInString( NewParsedString, out VariableList );

				foreach ( CBDTVariable Variable in VariableList )
				{
					OriginalVariableFound = true;
					Value = null;
						
					OriginalVariableFound = GetVariable( Variable, out Value );

					if ( !OriginalVariableFound )
					{
						// A missing variable is reported. In stub files it yields default list
						// data instead.
						Value = VariableNotFoundError( Variable, CBDTData.BDTDataType.ListData );
					}

					// FileLoadParsing is always true in this class, so a value that is still null
					// becomes 1 in 8 bytes and the expression can still be evaluated.
					if ( Value == null && m_BDTFile.FileLoadParsing )
					{
						Value = new CBDTData( 1, 8 );
					}

					NewParsedString = NewParsedString.Remove( Variable.StartingPosition + Offset, Variable.Count );
					NewParsedString = NewParsedString.Insert( Variable.StartingPosition + Offset, Value.ToString() );
					Offset += Value.ToString().Length - Variable.Count;
				}

				return NewParsedString;
			}

            /// <summary>
            /// Builds the lookup path. Without subscripts, the path is the node's list index. With
            /// subscripts, list indexes are inserted at the front only until the path is as long as
            /// the list index. Example: list index [0,2] with subscript [5] gives [0,5], and with
            /// subscripts [5,6] it gives [5,6] unchanged.
            /// </summary>
            protected int[] GetIndexes(CBDTVariable Variable)
			{
				int[] Indexes = null;

				if ( Variable.ArrayIndex != null )
				{
					//Insert list indexes before the variable indexes
                    List<int> NewIndex = new List<int>(m_ListIndex.Count);
					NewIndex.AddRange( Variable.ArrayIndex.ToArray() );

					for ( int Index = 0; Index < m_ListIndex.Count && NewIndex.Count < m_ListIndex.Count; ++Index )
						NewIndex.Insert( Index, m_ListIndex[ Index ] );

					Indexes = NewIndex.ToArray();
				}
				else
					Indexes = m_ListIndex.ToArray();

				return Indexes;
			}

			/// <summary>
			/// Tries the full path, then drops the last index and tries again until a value is
			/// found or the path is empty. Example: path [0,3] with nothing stored falls back to
			/// [0]. A name without a namespace that exists in more than one namespace is reported
			/// as ambiguous, and otherwise the first namespace that has it wins.
			/// </summary>
			protected bool GetVariable( CBDTVariable Variable, out CBDTData VariableValue )
			{
				bool Success = false;
				VariableValue = null;
                List<int> Indexes = new List<int>(GetIndexes(Variable));

				if ( !string.IsNullOrEmpty( Variable.Namespace ) )
				{
					while ( !Success && Indexes.Count > 0 )
					{
						Success = m_BDTFile.TryGetCBDTData( Variable.Namespace, Variable.VariableName, out VariableValue, Indexes.ToArray() );

						if ( !Success )
							if ( Indexes.Count > 0 )
								Indexes.RemoveAt( Indexes.Count - 1 );
					}

				}
				else
				{
					if ( m_BDTFile.GetVariableCount( Variable.VariableName ) > 1 )
						m_BDTFile.ParsingError( "Variable " + Variable.VariableName + " is ambiguous.  A namespace must be specified for this variable since it appears in multiple namespaces", 0, 0 );
					
					while ( !Success && Indexes.Count > 0 )
					{
						Success = m_BDTFile.TryGetCBDTData( Variable.VariableName, out VariableValue, Indexes.ToArray() );

						if ( !Success )
							if ( Indexes.Count > 0 )
								Indexes.RemoveAt( Indexes.Count - 1 );
					}
				}

				return Success;
			}

			/// <summary>
			/// Uses the same fallback search as GetVariable.
			/// </summary>
			protected bool ContainsVariable( CBDTVariable Variable )
			{
				CBDTData Value;
				return GetVariable( Variable, out Value );
			}

			/// <summary>
			/// A reference without a namespace is stored in the node's own namespace. Storing at a
			/// path that already holds a value is a ParsingError in CBDTFile.AddVariable.
			/// </summary>
			protected void AddVariable( CBDTVariable Variable, CBDTData VariableValue)
			{
				if ( string.IsNullOrEmpty( Variable.Namespace ) )
				{
					m_BDTFile.AddVariable( m_Namespace, Variable.VariableName, VariableValue, GetIndexes(Variable) );
				}
				else
				{
					m_BDTFile.AddVariable( Variable.Namespace, Variable.VariableName, VariableValue, GetIndexes(Variable) );
				}
			}

			/// <summary>
			/// Same namespace choice as AddVariable, but an existing value at the path is
			/// overwritten instead of reported.
			/// </summary>
			protected void AddOrUpdateVariable( CBDTVariable Variable, CBDTData VariableValue)
			{
				string Namespace = m_Namespace;

				if (!string.IsNullOrEmpty(Variable.Namespace))
					Namespace = Variable.Namespace;

				m_BDTFile.AddOrUpdateVariable(Namespace, Variable.VariableName, VariableValue, GetIndexes(Variable));
			}

			protected void FindVariablesInString( string ToBeParsed, out List<CBDTVariable> VariableList)
			{
				int Index = 0;
				int StartingNamespacePosition = 0;
				string Namespace = string.Empty;
				string VariableName = string.Empty;
				int StartingIndex;
                List<int> ArrayIndex = new List<int>();
				int CurSearchPosition;
				int CurBraceClosePosition;

                VariableList = new List<CBDTVariable>();
				CurSearchPosition = 0;

				while ( ( Index = ToBeParsed.IndexOf( '@', CurSearchPosition ) ) > -1 )
				{
					ArrayIndex = new List<int>();
					// Until a character that ends the name is found, the name is assumed to reach
					// the end of the text. The next '@' search starts from this position.
					CurSearchPosition = ToBeParsed.Length - 1;
					Namespace = string.Empty;
					StartingNamespacePosition = -1;

					// A dot right before '@' means a namespace. The scan walks left over letters
					// and digits, and meeting another dot first leaves the start at -1, which is
					// reported.
					if ( Index > 0 && ToBeParsed[ Index - 1 ] == '.' )
					{
						for ( int Index2 = Index - 2; Index2 >= 0; --Index2 )
						{
							if ( ToBeParsed[ Index2 ] == '.' )
							{
								break;
							}

							if ( ToBeParsed[ Index2 ] == ' ' || !char.IsLetterOrDigit( ToBeParsed[ Index2 ] ) || Index2 == 0 )
							{
								// At position 0 a letter belongs to the namespace. Anywhere else
								// the character that stopped the scan is excluded.
								StartingNamespacePosition = char.IsLetterOrDigit( ToBeParsed[ Index2 ] ) ? Index2 : Index2 + 1;
								break;
							}
						}

						if ( StartingNamespacePosition > -1 && Index - 1 - StartingNamespacePosition > 0 )
						{
							Namespace = ToBeParsed.Substring( StartingNamespacePosition, Index - 1 - StartingNamespacePosition );
						}
						else
						{
							m_BDTFile.ParsingError( "Namespaces must be a valid name containing only letters and digits.", 0, 0 );
						}
					}

					// StartingIndex is the first character after '@'.
					StartingIndex = ++Index;

					for ( int Index2 = StartingIndex ; Index2 < ToBeParsed.Length; ++Index2 )
					{
						if ( ToBeParsed[ Index2 ] == '[' )
						{
							if ( ArrayIndex.Count == 0 )
								VariableName = ToBeParsed.Substring( StartingIndex, Index2 - 1 - StartingIndex + 1 );
							CurBraceClosePosition = Index2;
							int CloseBracePosition = -1;

							for ( ++Index2; Index2 < ToBeParsed.Length; ++Index2 )
							{
								if ( ToBeParsed[ Index2 ]== ']' )
								{
									CloseBracePosition = Index2;

									if ( CurBraceClosePosition == CloseBracePosition - 1 )
									{
										m_BDTFile.ParsingError( "Subscript must have a valid expression", 0, 0 );
										break;
									}

									// The subscript text ends at the first ']' and is evaluated as
									// an unsigned expression, so it may itself contain variables
									// or calls.
									ArrayIndex.Add( (int)ParseValueAsUnsigned( ToBeParsed.Substring( CurBraceClosePosition + 1, CloseBracePosition - CurBraceClosePosition - 1 ) ) );
									break;
								}
							}

							if ( CloseBracePosition == -1 )
							{
								m_BDTFile.ParsingError( "Subscripts must contain a starting '[' and an ending ']'.  Between the two must either be a valid numeric value or an expression that evaluates to a numeric expression.", 0, 0 );
							}

						}
						else if ( ToBeParsed[ Index2 ] == ' ' || !char.IsLetterOrDigit( ToBeParsed[ Index2 ] ) )
						{
							CurSearchPosition = Index2 - 1;
							break;
						}
					}
					
					// An '@' not followed by a letter or digit leaves an empty name, which is
					// reported.
					if ( CurSearchPosition - StartingIndex + 1 <= 0 )
					{
						m_BDTFile.ParsingError( "Variables must be a valid name containing only letters and digits.", 0, 0 );
					}

					if ( ArrayIndex.Count == 0 )
					{
						VariableName = ToBeParsed.Substring( StartingIndex, CurSearchPosition - StartingIndex + 1 );
						// No subscripts gives a null ArrayIndex, which GetIndexes treats as "use
						// the list index only".
						ArrayIndex = null;
					}

					if ( StartingNamespacePosition > -1 )
					{
						VariableList.Add( new CBDTVariable( 
							VariableName,
							Namespace,
							StartingNamespacePosition, 
							CurSearchPosition - StartingNamespacePosition + 1,
							ArrayIndex ) );
					}
					else
					{
                        VariableList.Add(new CBDTVariable(
							VariableName,
							Namespace,
							StartingIndex - 1, 
							CurSearchPosition - StartingIndex + 2,
							ArrayIndex ) );
					}
				}
			}

			/// <summary>
			/// A variable reference as parsed from text: name, optional namespace, optional
			/// subscript values, and the span of the reference in the text it came from. The span
			/// is -1 and 0 when the reference was built in code.
			/// </summary>
			protected class CBDTVariable
			{
				private string m_VariableName;
				private string m_Namespace;
                private List<int> m_ArrayIndex;
				private int m_StartingPosition;
				private int m_Count;

				public CBDTVariable( string VariableName, string Namespace, int StartingPosition, int Count )
				{
					m_VariableName = VariableName;
					m_Namespace = Namespace;
					m_StartingPosition = StartingPosition;
					m_Count = Count;
					m_ArrayIndex = null;
				}

				public CBDTVariable( string VariableName, string Namespace )
				{
					m_VariableName = VariableName;
					m_Namespace = Namespace;
					m_StartingPosition = -1;
					m_Count = 0;
					m_ArrayIndex = null;
				}

				public CBDTVariable( string VariableName )
				{
					m_VariableName = VariableName;
					m_Namespace = null;
					m_StartingPosition = -1;
					m_Count = 0;
					m_ArrayIndex = null;
				}

                public CBDTVariable(string VariableName, string Namespace, int StartingPosition, int Count, List<int> ArrayIndex)
				{
					m_VariableName = VariableName;
					m_Namespace = Namespace;
					m_StartingPosition = StartingPosition;
					m_Count = Count;

					if ( ArrayIndex == null )
					{
						m_ArrayIndex = null;
					}
					else
                        m_ArrayIndex = new List<int>(ArrayIndex);
				}

				public string VariableName
				{
					get
					{
						return m_VariableName;
					}
					set
					{
						m_VariableName = value;
					}
				}

				public string Namespace
				{
					get
					{
						return m_Namespace;
					}
					set
					{
						m_Namespace = value;
					}
				}

                public List<int> ArrayIndex
				{
					get
					{
						return m_ArrayIndex;
					}
					set
					{
						m_ArrayIndex = value;
					}
				}

				public int StartingPosition
				{
					get
					{
						return m_StartingPosition;
					}
					set
					{
						m_StartingPosition = value;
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
			}
		}

		/// <summary>
		/// Handles bdt:Data and bdt:Variable elements. Data reads a fixed size, a typed value or a
		/// constant from the bytes, and Variable computes a value without consuming bytes. The
		/// result is stored under the node's name.
		/// </summary>
		protected class CBDTDataNode : CBDTNode
		{
			/// <summary>
			/// Attribute and element text is kept as raw text and evaluated again on each parse,
			/// because it may refer to variables whose values differ per input or per list
			/// iteration.
			/// </summary>
			protected string m_Value;
			protected string m_ByteSize;
			protected string m_Name;
			protected string m_Parameters;
			protected string m_DataType;
			protected bool m_Variable;

			public CBDTDataNode( CBDTFile BDTFile, XPathNavigator CurNode, CBDTNode ParentNode, CBDTNode ChildNode, CBDTNode PreviousSiblingNode, CBDTNode NextSiblingNode, string Namespace )
				: base( BDTFile, ParentNode, ChildNode, PreviousSiblingNode, NextSiblingNode, Namespace )
			{
				ParseCurrentNode( CurNode );
			}

			protected CBDTDataNode( CBDTDataNode BDTNode ) : base( (CBDTNode)BDTNode )
			{
				m_ByteSize = BDTNode.m_ByteSize;
				m_Name = BDTNode.m_Name;
				m_Parameters = BDTNode.m_Parameters;
				m_Value = BDTNode.m_Value;
				m_DataType = BDTNode.m_DataType;
				m_Variable = BDTNode.m_Variable;
			}

			protected override CBDTNode Copy()
			{
				CBDTDataNode CopyNode = new CBDTDataNode( this );
				return CopyNode;
			}

			/// <summary>
			/// Variable nodes write nothing. A data node looks up its own name in its own namespace
			/// and writes the whole value when typed, or the first ByteSize bytes otherwise. A name
			/// with no stored value adds nothing.
			/// </summary>
			public override void GetBDTDatalinkFile( List<byte> BDTFile)
			{
				CBDTData Value = null;
				
				if ( !m_Variable )
					if ( GetVariable( new CBDTVariable( m_Name, m_Namespace ), out Value ) == true )
                    {
                        if (!string.IsNullOrEmpty(m_DataType))
                        {
                            BDTFile.AddRange(Value.GetAllData() );
                        }
                        else
                        {
							BDTFile.AddRange(Value.GetAllData((int)ParseValueAsUnsigned(m_ByteSize)));
                        }
                    }
			}

            /// <summary>
            /// Returns whether the bytes at CurIndex fit this node, advancing CurIndex by the bytes
            /// consumed on success. The bounds check uses the ByteSize attribute, which is null for
            /// Variable nodes and so counts as 0.
            /// </summary>
            public override bool ParseBDTDatalinkFile(List<byte> BDTFile, ref int CurIndex)
			{
				bool Success = false;
				int ByteSize = 0;
				CBDTData DataValue = null;
				
				if ( m_ByteSize == null )
				{
					ByteSize = 0;
				}
				else
				{
					ByteSize = (int)ParseValueAsUnsigned( m_ByteSize );
				}

                if ((CurIndex + ByteSize) <= BDTFile.Count)
				{
					int LengthFound;

					if ( m_Variable )
					{
						// A Variable with a data type decodes its constant text as that type.
						// Without a type it holds the evaluated value in 8 bytes. Either way
						// ByteSize stays 0, so no input is consumed.
						if ( !string.IsNullOrEmpty( m_DataType ) )
						{
							Success = GetDataType( m_DataType, ParseValueAsArray( m_Value ).GetAllData(), 0, out DataValue, out LengthFound );
						}
						else
						{
							DataValue = new CBDTData( ParseValueAsUnsigned(m_Value),8);
							Success = true;
						}
					}
					else if ( !string.IsNullOrEmpty( m_DataType ) )
					{
						// A typed field decodes at CurIndex, and the decoded length replaces
						// ByteSize as the number of bytes consumed.
						if ( Success = GetDataType( m_DataType, BDTFile,  CurIndex, out DataValue, out LengthFound ) )
							ByteSize = LengthFound;
					}
					else if ( m_Value != null )
					{

						// A constant must equal the next ByteSize bytes exactly. Example: ByteSize
						// 2 with value 258 is encoded into 2 bytes and compared with the 2 bytes
						// at CurIndex.
						DataValue = new CBDTData( ParseValueAsUnsigned(m_Value), ByteSize );

						Success = HelperFunctions.ListCompare( DataValue.GetAllData(), BDTFile.GetRange( CurIndex, ByteSize ));

						if ( !Success )
						{
							m_BDTFile.ParsingError( string.Format( "Failure in data node ({0}) in non data type comparison.", m_Name ), CurIndex, 0 );
						}
					}
					else
					{
						Success = true;
						// With no type and no constant, the next ByteSize bytes are copied as they
						// are.
						DataValue = new CBDTData(BDTFile.GetRange(CurIndex, ByteSize));
					}

					// The value is stored in the node's namespace at the node's own list-index
					// path.
					AddVariable( new CBDTVariable( m_Name ), DataValue );
				}
				else
				{
					m_BDTFile.ParsingError( string.Format( "Failure in data node ({0}). Byte size of {1:d} exceeded end of list.", m_Name, ByteSize ), CurIndex, 0 );
				}

				if ( Success )
                    CurIndex += ByteSize;

				return Success;
			}

			/// <summary>
			/// Checks the element while the template is built. It requires a ByteSize unless the
			/// node is a Variable or has a data type, evaluates constants to check them, and stores
			/// a placeholder under the node's name so that later nodes can refer to it.
			/// </summary>
			protected void ParseCurrentNode( XPathNavigator BDTNavigator )
			{
				int? ByteSize;
				CBDTData ReturnData = null;

				ByteSize = null;
				m_Variable = false;

				m_DataType = null;

				if ( BDTNavigator.Name == "bdt:Variable" )
				{
					ByteSize = 0;
					m_Variable = true;
				}
				else if ( BDTNavigator.MoveToAttribute( "ByteSize", "" ) )
				{
					m_ByteSize = BDTNavigator.Value;
					// Evaluated here only to check it. The text is kept in m_ByteSize and
					// evaluated again for each parse.
					ulong ByteSizeValue = ParseValueAsUnsigned( m_ByteSize );
                    BDTNavigator.MoveToParent();
					ByteSize = (int)ByteSizeValue;
				}

				if ( BDTNavigator.MoveToAttribute( "DataType", "" ) )
				{
					//DataType to parse.
					m_DataType = BDTNavigator.Value;

					BDTNavigator.MoveToParent();
					
					if ( BDTNavigator.MoveToAttribute( "Parameters", "" ) )
					{
						m_Parameters = BDTNavigator.Value;
						BDTNavigator.MoveToParent();
					}

					// A typed field takes its size from its placeholder's length, which overrides
					// any ByteSize attribute.
					ReturnData = GetDataType( m_DataType, BDTNavigator );
					
					ByteSize = ReturnData.Length;
				}

				if ( ByteSize == null )
				{
					throw new BDTInformationException( "Data node must contain a ByteSize.", BDTNavigator, 0, 0 );
				}

				// The navigator's Value is the element's text content, so text that is only
				// whitespace counts as no constant.
				if ( BDTNavigator.Value.Trim() != string.Empty )
				{
					m_Value = BDTNavigator.Value;

					if ( string.IsNullOrEmpty( m_DataType ) )
					{
						// Variable nodes carry no ByteSize, so their constants are always stored
						// in 8 bytes.
						if ( m_Variable ) //Can't contain byte size if variable so setting it to always be 8.
						{
							ReturnData = new CBDTData( ParseValueAsUnsigned( m_Value ), 8 );
						}
						else
							ReturnData = new CBDTData( ParseValueAsUnsigned( m_Value ), ByteSize.Value );
					}
					else
					{
						int LengthFound;
						if ( !GetDataType( m_DataType, ParseValueAsArray( m_Value ).GetAllData(), 0, out ReturnData, out LengthFound) )
						{
							m_BDTFile.ParsingError( "DataType contains a constant value but the value is not valid for the datatype.", 0, 0 );
						}
					}
				}
				else if ( m_Variable == true )
				{
					throw new BDTInformationException( "Variable must contain a value.", BDTNavigator, 0, 0 ) ;
				}
				
				if ( BDTNavigator.MoveToAttribute( "Name", "" ) )
				{
					m_Name = BDTNavigator.Value;
					BDTNavigator.MoveToParent();
				}
				else
				{
                    // Unnamed nodes get a fresh GUID as their name, so they never clash with each
                    // other in the duplicate check.
                    m_Name = Guid.NewGuid().ToString();
				}

				// The duplicate check uses the same path fallback as GetVariable, so a name
				// already stored at a shorter path in this namespace also counts as a duplicate.
				if ( ContainsVariable( new CBDTVariable( m_Name, m_Namespace ) ) )
				{
					m_BDTFile.ParsingError( "bdt:Data nodes cannot have duplicate names within the same namespace.", 0, 0 );
				}
				else
				{
					AddVariable( new CBDTVariable( m_Name ), ReturnData );
				}
			}

			/// <summary>
			/// Returns a placeholder for a data type while the template is built. The Parameters
			/// text is still evaluated, so a GIDData or PIDData reference must name an existing GID
			/// or PID variable. An unknown type name throws.
			/// </summary>
			private CBDTData GetDataType( string DataType, XPathNavigator BDTNavigator )
			{
				CBDTData ReturnData = null;

				if ( DataType == "GIDEncoding" )
				{
					if ( !string.IsNullOrEmpty( m_Parameters ) )
					{
						// The encoding number is evaluated only to check it here. Decoding
						// evaluates it again.
						ParseValueAsUnsigned(m_Parameters);
						//Don't need to save this operation
					}

					ReturnData = CBDTData.GetDefaultData(CBDTData.BDTDataType.GIDEncoding, m_BDTFile, 0x01);
				}
				else if ( DataType == "GIDData" )
				{
					if (!string.IsNullOrEmpty(m_Parameters))
					{
                        ParseValueAsGID(m_Parameters);
						ReturnData = CBDTData.GetDefaultData(CBDTData.BDTDataType.GIDData, m_BDTFile, 0x01);
					}
					else
					{
						m_BDTFile.ParsingError("GIDData requires a GID parameter", 0, 0);
					}
				}
				else if ( DataType == "CDLPID" )
				{
					ReturnData = CBDTData.GetDefaultData(CBDTData.BDTDataType.CDLPID, m_BDTFile, 0x00);
				}
				else if ( DataType == "PIDData" )
				{
					if ( !string.IsNullOrEmpty( m_Parameters ) )
					{
                        ParseValueAsPID(m_Parameters);

                        ReturnData = CBDTData.GetDefaultData(CBDTData.BDTDataType.CDLPIDData, m_BDTFile, 0x01);
					}
					else
					{
						m_BDTFile.ParsingError( "PIDData requires a CDLPID parameter", 0, 0 );
					}
				}
				else
				{
					throw new BDTInformationException( "Unkown data type: " + DataType, BDTNavigator, 0, 0 );
				}

				return ReturnData;
			}

            /// <summary>
            /// Decodes a typed value at CurIndex and reports the bytes it took in DataLength. A
            /// failure goes through ParsingError, and if that returns, the result is false with
            /// null Data.
            /// </summary>
            private bool GetDataType(string DataType, List<byte> ByteList, int CurIndex, out CBDTData Data, out int DataLength)
			{
				bool Success = false;
				uint Encoding = 0;
				ulong PID = 0;
				IPIDAttributeV1 PIDAttributes;
                IPIDBaseV1 RefPID;
				bool IsCDLPIDLargePID = false;
                List<byte> Bytes;
				CGIDData GIDData;

				DataLength = 0;
				Data = null;

				if ( DataType == "GIDEncoding" )
				{
					if ( CGIDEncoding.ContainsEncoding( ByteList, CurIndex, m_BDTFile.m_Database, out DataLength ) )
					{
						if ( !string.IsNullOrEmpty( m_Parameters ) )
						{
                            // The encoding number comes from Parameters, or is 0 when none is
                            // given.
                            Encoding = (uint)ParseValueAsUnsigned(m_Parameters);
						}

						Data = new CBDTData( new CGID( Encoding, ByteList.GetRange( CurIndex, DataLength ), m_BDTFile.m_Database ) );
						Success = true;
					}
					else
					{
						m_BDTFile.ParsingError( "Failure in GetDataType - GIDEncoding was not found in byte.", CurIndex, 0 );
					}
				}
				else if ( DataType == "GIDData" )
				{
					if ( !string.IsNullOrEmpty( m_Parameters ) )
					{
						// The referenced GID decides how the data bytes are decoded.
						CGID GID = ParseValueAsGID( m_Parameters );

						if ( CGIDData.TryGetGIDData( ByteList, CurIndex, GID, out GIDData ) )
						{
							Data = new CBDTData( GIDData );
							DataLength = Data.Length;
							Success = true;
						}
						else
						{
							m_BDTFile.ParsingError( "Failure in GetDataType - GIDData not found in byte list.", CurIndex, 0 );
							DataLength = 0;
						}
					}
					else
					{
						m_BDTFile.ParsingError( "Failure in GetDataType - GIDData requires a GID encoding parameter.", CurIndex, 0 );
					}
				}
				else if ( DataType == "CDLPID" )
				{
					if ( HelperFunctions.GetCDLPID( ByteList, CurIndex, out PID, out DataLength ) )
					{
                        Data = new CBDTData(m_BDTFile.m_ObjectCreator.CreateObject<IPIDBaseV1, ulong>(PID), false);
						Success = true;
					}
					else
					{
						m_BDTFile.ParsingError( "Failure in GetDataType - CDLPID not found in byte list.", CurIndex, 0 );
					}
				}
				else if ( DataType == "PIDData" )
				{
					if ( !string.IsNullOrEmpty( m_Parameters ) )
					{
						RefPID = ParseValueAsPID( m_Parameters );

                        // The database gives the referenced PID's maximum data length, which
                        // limits how many bytes GetCDLPIDValue may read.
                        if (m_BDTFile.m_Database.GetPIDAttributes(DATALINK.NONE, RefPID.PID, out PIDAttributes))
						{
                            // For this one PID value, GetCDLPIDValue is told to use its large
                            // form, and one byte more than the returned data is counted as
                            // consumed.
                            IsCDLPIDLargePID = RefPID.PID == 0xF835;
							DataLength = 0;

							if ( HelperFunctions.GetCDLPIDValue( ByteList, CurIndex, PIDAttributes.MaxDataLength, IsCDLPIDLargePID, out Bytes ) )
							{
                                // The decoded bytes go into the object returned by Copy, which is
                                // then stored as this node's value.
                                RefPID.Copy(out RefPID);
                                RefPID.UpdateData(Bytes, false);

                                Data = new CBDTData(RefPID, true);
								DataLength += Bytes.Count;

								if ( IsCDLPIDLargePID )
									++DataLength;

								Success = true;
							}
							else
							{
								m_BDTFile.ParsingError( "Failure in GetDataType - PIDData not found in byte list.", CurIndex, 0 );
							}
						}
						else
						{
							m_BDTFile.ParsingError( string.Format( "Failure in GetDataType - PIDData attributes not found for PID {0:X2}.", RefPID.PID ), CurIndex, 0 );
						}
					}
					else
					{
						m_BDTFile.ParsingError( "Failure in GetDataType - PIDData requires a PID parameter.", CurIndex, 0 );
					}
				}
				
				return Success;
			}

		}

		/// <summary>
		/// Places another BDTFile's top-level records under this node as a copied child chain,
		/// moved into the importing file and given a namespace.
		/// </summary>
		protected class CBDTImportNode : CBDTNode
		{
			protected string m_Optional;

			public CBDTImportNode( CBDTFile BDTFile, XPathNavigator CurNode, CBDTNode ParentNode, CBDTNode ChildNode, CBDTNode PreviousSiblingNode, CBDTNode NextSiblingNode, string Namespace )
				: base ( BDTFile, ParentNode, ChildNode, PreviousSiblingNode, NextSiblingNode, Namespace )
			{
				ParseCurrentNode( CurNode );
			}

			protected CBDTImportNode( CBDTImportNode ToCopy ) : base( (CBDTNode)ToCopy )
			{
				m_Optional = ToCopy.m_Optional;
			}

			protected override CBDTNode Copy()
			{
				CBDTImportNode CopyNode = new CBDTImportNode( this );
				return CopyNode;
			}

			public override void GetBDTDatalinkFile(List<byte> BDTFile)
			{
				if ( m_ChildNode != null )
				{
					m_ChildNode.GetBDTDatalinkFileFromFirstNode( BDTFile );
				}
			}

            /// <summary>
            /// A failed child chain is dropped so that write-back skips it. The failure is still
            /// accepted when Optional evaluates to true and no bytes were consumed. Example: an
            /// optional import whose first node fails at the starting index succeeds and leaves
            /// CurIndex unchanged. ParsingError throws here, so this path matters only where a
            /// subclass lets it return.
            /// </summary>
            public override bool ParseBDTDatalinkFile(List<byte> BDTFile, ref int CurIndex)
			{
				bool Optional = ParseValueAsBoolean( m_Optional );
				CBDTNode Child = m_ChildNode;
				bool Success = true;
				int PreviousIndex = CurIndex;
				
				if ( Child != null )
				{
					Success = Child.ParseBDTDatalinkFileFromFirstNode( BDTFile, ref CurIndex );

					if ( !Success )
					{
						m_ChildNode = null; //For any later parsing, remove this node as it doesn't parse.

						if ( Optional == true )
						{
							if ( CurIndex == PreviousIndex )
								Success = true;

						}
					}
				}

				return Success;
			}

			/// <summary>
			/// The element text names the imported file's ID. That file must already be in
			/// m_BDTFiles, which the dependency sort in Parse ensures. Optional defaults to "0",
			/// which evaluates to false.
			/// </summary>
			protected void ParseCurrentNode( XPathNavigator BDTNavigator )
			{
				string FileID = BDTNavigator.Value;
				CBDTFile File;
				string NewNamespace = null;
				m_Optional = "0";

				if ( BDTNavigator.MoveToAttribute( "Optional", "" ) )
				{
					m_Optional = BDTNavigator.Value;
					ParseValueAsBoolean( m_Optional );
					BDTNavigator.MoveToParent();
				}

				if ( !m_BDTFile.m_BDTFiles.TryGetValue( FileID, out File ) )
				{
					throw new BDTInformationException( "Imported BDT file not found in list: " + FileID, BDTNavigator, 0, 0 );
				}

				// Without a Namespace attribute the imported records take the importing node's
				// namespace.
				if ( !TryGetNameSpaceNode( BDTNavigator, out NewNamespace ) )
				{
					NewNamespace = m_Namespace;
				}

				// The imported records are copied, not shared, so each import can be given its own
				// namespace and parsed separately.
				m_ChildNode = CBDTNode.Copy( File.m_BDTRecords, this, m_BDTFile );

				if ( NewNamespace != null )
					m_ChildNode.RecursiveSetNamespace( NewNamespace );

				return;
			}
		}

		/// <summary>
		/// Repeats its child chain for each value from Index to To inclusive, with an optional
		/// Condition checked before every pass and an index variable holding the current value.
		/// </summary>
		protected class CBDTListNode : CBDTNode
		{
			protected string m_Index;
			protected string m_Count;
			protected string m_Variable;
			protected string m_Condition;

			public CBDTListNode( CBDTFile BDTFile, XPathNavigator CurNode, CBDTNode ParentNode, CBDTNode ChildNode, CBDTNode PreviousSiblingNode, CBDTNode NextSiblingNode, string Namespace )
				: base( BDTFile, ParentNode, ChildNode, PreviousSiblingNode, NextSiblingNode, Namespace )
			{
				ParseCurrentNode( CurNode );
			}

			protected CBDTListNode( CBDTListNode ToCopy ) : base( (CBDTNode)ToCopy )
			{
				m_Index = ToCopy.m_Index;
				m_Count = ToCopy.m_Count;
				m_Variable = ToCopy.m_Variable;
				m_Condition = ToCopy.m_Condition;
			}

			protected override CBDTNode Copy()
			{
				CBDTListNode CopyNode = new CBDTListNode( this );
				return CopyNode;
			}

			public override void GetBDTDatalinkFile(List<byte> BDTFile)
			{
				if ( m_ChildNode != null )
				{
					m_ChildNode.GetBDTDatalinkFileFromFirstNode( BDTFile );
				}
			}

            /// <summary>
            /// Copies the template child chain for each pass, gives the copy its iteration number
            /// at this list's depth, parses it, and links the parsed copies into one sibling chain.
            /// The first copy becomes the new child. Example: Index 1 and To 3 run three passes
            /// with iteration numbers 0, 1 and 2, while the index variable holds 1, 2 and 3.
            /// </summary>
            public override bool ParseBDTDatalinkFile(List<byte> BDTFile, ref int CurIndex)
			{
				bool Success = true;
				CBDTNode CurrentNode = m_ChildNode;
				CBDTNode PreviousNode = null;
				CBDTNode LastNode = null;
				CBDTData Data;
				string Namespace = m_Namespace;
				int StartListIndex = 0;
				int ListIndex = 0;
				int StartingIndex = (int)ParseValueAsUnsigned( m_Index);
				int EndingIndex = (int)ParseValueAsUnsigned( m_Count );

				if ( m_ChildNode !=null )
					Namespace = m_ChildNode.Namespace;

				Data = new CBDTData( (ulong)StartingIndex, 4 );
				AddVariable( new CBDTVariable( m_Variable, Namespace ), Data );

				// Children were built with one extra path entry under this node, so this list's
				// counter sits at the position equal to this node's path length. Example: a list
				// with path [0] numbers its children at position 1.
				StartListIndex = m_ListIndex.Count;
				//For each time through the loop the child node must contain the index number of its parent node's loop.
				//This is so if there are any child nodes that need to store a variable with an index, they know their correct index.
				if ( CurrentNode != null )
				{
					for ( int Index = StartingIndex; Index <= EndingIndex && Success != false; ++Index )
					{
						if ( m_Condition != null )
							if ( !ParseValueAsBoolean( m_Condition ) )
								break;

						// Updates the stored index variable in place, so expressions in the next
						// copy read the current value.
						Data.Update( (ulong)Index, 4 );
						// Each pass copies from the original template chain, captured in
						// CurrentNode before m_ChildNode is replaced.
						LastNode = CBDTNode.Copy( CurrentNode, this, CurrentNode.BDTFile );
						LastNode.RecursiveSetListIndex( StartListIndex, ListIndex++ );
						Success = LastNode.ParseBDTDatalinkFileFromFirstNode( BDTFile, ref CurIndex );
						
						if ( Success )
						{
							// When To is less than Index no pass runs, and m_ChildNode stays the
							// unparsed template chain.
							if ( Index == StartingIndex )
								m_ChildNode = LastNode;

							if ( PreviousNode != null )
							{
								LastNode.PreviousSiblingNode = PreviousNode;
								PreviousNode.NextSiblingNode = LastNode;
							}

							// A copy may contain several siblings. The walk finds the last one so
							// the next pass links after it.
							while ( LastNode.NextSiblingNode != null )
								LastNode = LastNode.NextSiblingNode;
						
							PreviousNode = LastNode;
						}
					}
				}
				
				return Success;
			}

			/// <summary>
			/// Index and To are both required and are evaluated once to check them. The index
			/// variable is named by IndexVariable or gets a GUID. A placeholder for it is stored
			/// before the children are built so that their expressions can refer to it.
			/// </summary>
			protected void ParseCurrentNode( XPathNavigator BDTNavigator )
			{
                int? StartingIndex = null;
                int? EndingIndex = null;
				m_Variable = null;
				m_Condition = null;

				if ( BDTNavigator.MoveToAttribute( "Index", "" ) )
				{
					m_Index = BDTNavigator.Value;
					ulong Index = ParseValueAsUnsigned( m_Index );
					BDTNavigator.MoveToParent();
					StartingIndex = (int)Index;
				}

				if ( BDTNavigator.MoveToAttribute( "To", "" ) )
				{
					m_Count = BDTNavigator.Value;
					ulong Count = ParseValueAsUnsigned( m_Count );
					BDTNavigator.MoveToParent();
					EndingIndex = (int)Count;
				}

				if ( BDTNavigator.MoveToAttribute( "IndexVariable", "" ) )
				{
					m_Variable = BDTNavigator.Value;
					BDTNavigator.MoveToParent();
				}
				else
				{
					m_Variable = System.Guid.NewGuid().ToString();
				}

				if ( BDTNavigator.MoveToAttribute( "Condition", "" ) )
				{
					m_Condition = BDTNavigator.Value;
					ParseValueAsBoolean( m_Condition );
					BDTNavigator.MoveToParent();
				}

				string NewNamespace;
				if ( !TryGetNameSpaceNode( BDTNavigator, out NewNamespace ) )
				{
					NewNamespace = m_Namespace;
				}

				if ( StartingIndex == null || EndingIndex == null )
				{
					throw new BDTInformationException( "List node must contain both an index and a count.", BDTNavigator, 0, 0 );
				}
				
				CBDTData Data = new CBDTData( (ulong)StartingIndex.Value, 4 );
				AddVariable( new CBDTVariable( m_Variable, NewNamespace ), Data );

				if ( BDTNavigator.MoveToFirstChild() )
				{
					// Children are built inside this list, so each one's path gains the extra
					// entry set by the CBDTNode constructor.
					ChildNode = m_BDTFile.RecursiveNavigateXML( BDTNavigator, NewNamespace, this, null );
					BDTNavigator.MoveToParent();
				}
			}
		}
		
		/// <summary>
		/// One branch of an If, ElseIf and Else chain. Branches are sibling nodes, and the branch
		/// whose test passes unlinks the branches after it.
		/// </summary>
		protected class CBDTIfNode : CBDTNode
		{
			private enum IfType { If, IfElse, Else };

			private string m_Test;
			private string m_VariableDefined;
			private string m_VariableNotDefined;
            IfType m_TypeOfIf;

			public CBDTIfNode( CBDTFile BDTFile, XPathNavigator CurNode, CBDTNode ParentNode, CBDTNode ChildNode, CBDTNode PreviousSiblingNode, CBDTNode NextSiblingNode, string Namespace )
				: base ( BDTFile, ParentNode, ChildNode, PreviousSiblingNode, NextSiblingNode, Namespace )
			{
				ParseCurrentNode( CurNode );
			}

			protected CBDTIfNode( CBDTIfNode ToCopy ) : base( (CBDTNode)ToCopy )
			{
				m_Test = ToCopy.m_Test;
				m_VariableDefined = ToCopy.m_VariableDefined;
				m_VariableNotDefined = ToCopy.m_VariableNotDefined;
				m_TypeOfIf = ToCopy.m_TypeOfIf;
			}

			protected override CBDTNode Copy()
			{
				CBDTIfNode CopyNode = new CBDTIfNode( this );
				return CopyNode;
			}

			public override void GetBDTDatalinkFile(List<byte> BDTFile)
			{
				if ( m_ChildNode != null && PerformTest() )
				{
					m_ChildNode.GetBDTDatalinkFileFromFirstNode( BDTFile );
				}
			}

			/// <summary>
			/// When the test passes, the child chain is parsed and any ElseIf or Else siblings that
			/// follow are cut out of the chain, so they are neither parsed nor written back. When
			/// it fails, the child is dropped and the walk goes on to the next sibling. Example:
			/// with If false, ElseIf true and then Else, the ElseIf runs and removes the Else.
			/// </summary>
			public override bool ParseBDTDatalinkFile(List<byte> BDTFile, ref int CurIndex)
			{
				CBDTNode Child = m_ChildNode;
				bool SuccessfulParse = true;

				SuccessfulParse = PerformTest();

				if ( SuccessfulParse )
				{
					if ( Child != null )
					{
						SuccessfulParse = Child.ParseBDTDatalinkFileFromFirstNode( BDTFile, ref CurIndex );
					}

					if ( SuccessfulParse )
					{
						while ( NextSiblingNode != null )
						{
							CBDTIfNode NextNode = NextSiblingNode as CBDTIfNode;
							
							if ( NextNode == null )
								break;

							if ( NextNode.m_TypeOfIf == IfType.IfElse || NextNode.m_TypeOfIf == IfType.Else )
								NextSiblingNode = NextNode.m_NextSiblingNode;
							else
								break;
						}
					}
				}
				else
				{
					m_ChildNode = null;
					SuccessfulParse = true;
				}

				return SuccessfulParse;
			}


			/// <summary>
			/// An Else has no test, so it always passes. The checks run in order and each one
			/// overwrites the last, so when VariableDefined is present it alone decides.
			/// </summary>
			protected bool PerformTest()
			{
				bool Success = true;

				if ( m_Test != null )
					Success = ParseValueAsBoolean( m_Test );

				if ( m_VariableNotDefined != null )
					Success = !ContainsVariable( new CBDTVariable( m_VariableNotDefined ) );

				if ( m_VariableDefined != null )
					Success = ContainsVariable( new CBDTVariable( m_VariableDefined ) );

				return Success;
			}

			/// <summary>
			/// An ElseIf or Else must directly follow an If or ElseIf sibling. The previous sibling
			/// is already known because RecursiveNavigateXML passes it in. A branch that is not an
			/// Else needs at least one of test, VariableNotDefined or VariableDefined.
			/// </summary>
			protected void ParseCurrentNode( XPathNavigator BDTNavigator )
			{
				bool TestFound = false;
				string NewNamespace;
				bool Success = false;

				switch ( BDTNavigator.Name )
				{
					case "bdt:If":
						m_TypeOfIf = IfType.If;
						break;
					case "bdt:ElseIf":
						m_TypeOfIf = IfType.IfElse;
						break;
					case "bdt:Else":
						m_TypeOfIf = IfType.Else;
						break;
				}

				if ( m_TypeOfIf == IfType.If )
				{
					Success = true;
				}
				else if ( m_TypeOfIf == IfType.Else || m_TypeOfIf == IfType.IfElse )
				{
					if ( m_PreviousSiblingNode != null )
					{
						CBDTIfNode SiblingNode = m_PreviousSiblingNode as CBDTIfNode;
						if ( SiblingNode != null )
							if ( SiblingNode.m_TypeOfIf == IfType.If || SiblingNode.m_TypeOfIf == IfType.IfElse )
								Success = true;
					}
				}

				if ( !Success )
				{
					m_BDTFile.ParsingError( "bdt:ElseIf and bdt:Else must be preceded by a bdt:If or bdt:ElseIf", 0, 0 );
				}

				if ( m_TypeOfIf != IfType.Else )
				{
					if ( BDTNavigator.MoveToAttribute( "test", "" ) )
					{
						TestFound = true;
						m_Test = BDTNavigator.Value;
						// Evaluated once to check it. The text is evaluated again on each parse.
						ParseValueAsBoolean( m_Test );
						BDTNavigator.MoveToParent();
					}

					if ( BDTNavigator.MoveToAttribute( "VariableNotDefined", "" ) )
					{
						TestFound = true;
						m_VariableNotDefined = BDTNavigator.Value;
						BDTNavigator.MoveToParent();
					}

					if ( BDTNavigator.MoveToAttribute( "VariableDefined", "" ) )
					{
						TestFound = true;
						m_VariableDefined = BDTNavigator.Value;
						BDTNavigator.MoveToParent();
					}
				}
				else
					TestFound = true;

				if ( !TryGetNameSpaceNode( BDTNavigator, out NewNamespace ) )
				{
					NewNamespace = m_Namespace;
				}

				if ( !TestFound )
				{
					throw new BDTInformationException( "If node must contain a test attribute with the condition to test for or variable defined node.", BDTNavigator, 0, 0 );
				}

				if ( BDTNavigator.MoveToFirstChild() )
				{
					ChildNode = m_BDTFile.RecursiveNavigateXML( BDTNavigator, NewNamespace, this, null );
					BDTNavigator.MoveToParent();
				}
			}
		}

		protected class CBDTOperationNode : CBDTNode
		{
			private string m_Operation;
			private CBDTVariable m_Assignment;

			public CBDTOperationNode( CBDTFile BDTFile, XPathNavigator CurNode, CBDTNode ParentNode, CBDTNode ChildNode, CBDTNode PreviousSiblingNode, CBDTNode NextSiblingNode, string Namespace )
				: base ( BDTFile, ParentNode, ChildNode, PreviousSiblingNode, NextSiblingNode, Namespace )
			{
				ParseCurrentNode( CurNode);
			}

			protected CBDTOperationNode( CBDTOperationNode ToCopy) : base( (CBDTNode)ToCopy )
			{
				m_Operation = ToCopy.m_Operation;
				m_Assignment = ToCopy.m_Assignment;
			}

			protected override CBDTNode Copy()
			{
				CBDTOperationNode CopyNode = new CBDTOperationNode( this );
				return CopyNode;
			}

            public override bool ParseBDTDatalinkFile(List<byte> BDTFile, ref int CurIndex)
			{
				ulong Operation = ParseValueAsUnsigned(m_Operation);
				CBDTData Var;

				if ( m_Assignment != null )
					if ( GetVariable( m_Assignment, out Var ) )
						Var.Update( Operation, Var.Length );

				return true;
			}

			protected void ParseCurrentNode( XPathNavigator BDTNavigator )
			{
				m_Operation = BDTNavigator.Value;
				List<CBDTVariable> VariableList;
				int Index;

				if ( ExpressionParser.ContainsAssignment( m_Operation, out Index ) )
				{
					string AssignmentVariable = m_Operation.Substring( 0, Index );
					m_Operation = m_Operation.Remove( 0, Index + 1 );

					FindVariablesInString( AssignmentVariable, out VariableList );
					if ( VariableList.Count == 0 )
						m_BDTFile.ParsingError( "Operation contained an assignment operator but no variable to be assigned to.", 0, 0 );
					else if ( VariableList.Count > 1 )
						m_BDTFile.ParsingError( "Operation contained an assignment operator with more than one assignment variable.  Only one can be specified.", 0, 0 );
					else
					{
						m_Assignment = VariableList[ 0 ];

						if ( !ContainsVariable( m_Assignment ) )
						{
							if ( m_Assignment.Namespace != null )
								m_BDTFile.ParsingError( "Variable " + m_Assignment.Namespace + "." + m_Assignment.VariableName +" not found in variable list.", 0, 0 );
							else
								m_BDTFile.ParsingError( "Variable " + m_Assignment.VariableName +" not found in variable list.",0, 0 );
						}
					}
				}

				// The right-hand side is evaluated once here only to check it.
				ParseValueAsUnsigned( m_Operation );
			}
		}

		/// <summary>
		/// Lets its children look at the raw input. The whole byte list and the current position
		/// are stored as variables while the children parse, and afterwards the parse position is
		/// set from the position variable.
		/// </summary>
		protected class CBDTPeekNode : CBDTNode
		{
			private string m_Array;
			private string m_CurrentIndex;

			public CBDTPeekNode( CBDTFile BDTFile, XPathNavigator CurNode, CBDTNode ParentNode, CBDTNode ChildNode, CBDTNode PreviousSiblingNode, CBDTNode NextSiblingNode, string Namespace )
				: base ( BDTFile, ParentNode, ChildNode, PreviousSiblingNode, NextSiblingNode, Namespace )
			{
				ParseCurrentNode( CurNode);
			}

			protected CBDTPeekNode( CBDTPeekNode ToCopy) : base( (CBDTNode)ToCopy )
			{
				m_Array = ToCopy.m_Array;
				m_CurrentIndex = ToCopy.m_CurrentIndex;
			}

			protected override CBDTNode Copy()
			{
                CBDTPeekNode CopyNode = new CBDTPeekNode(this);
				return CopyNode;
			}

			public override void GetBDTDatalinkFile(List<byte> BDTFile)
			{
				if ( m_ChildNode != null )
				{
					m_ChildNode.GetBDTDatalinkFileFromFirstNode( BDTFile );
				}
			}

            public override unsafe bool ParseBDTDatalinkFile( List<byte> BDTFile, ref int CurIndex )
			{
				bool Success = true;
				string Namespace = m_Namespace;
                if ( m_ChildNode != null )
                    Namespace = m_ChildNode.Namespace;
              
				
				// Pinning CurIndex lets the IntPointer value read the live parse position while
				// the children advance it through the same ref.
				fixed ( int* pCurIndex = &CurIndex )
				{
					CBDTData BDTFileData = new CBDTData( BDTFile );
					CBDTData BDTFileIndex = new CBDTData(pCurIndex);

					// The array variable wraps the caller's list itself, so both refer to the same
					// bytes.
					AddVariable( new CBDTVariable( m_Array, Namespace ), BDTFileData );
					AddVariable( new CBDTVariable( m_CurrentIndex, Namespace ), BDTFileIndex );

					if ( m_ChildNode != null )
						Success = m_ChildNode.ParseBDTDatalinkFileFromFirstNode( BDTFile, ref CurIndex );

					// Both variables are removed after the children run, so they exist only during
					// this peek.
					m_BDTFile.RemoveVariable( Namespace, m_CurrentIndex );
					m_BDTFile.RemoveVariable( Namespace, m_Array );

					if ( Success )
						CurIndex = (int)CConversions.ListToUInt64( BDTFileIndex.GetAllData(), true );
				}

				return Success;
			}

			/// <summary>
			/// Array and CurrentIndex are both required. Placeholders of 1000 bytes and an 8-byte
			/// zero index are stored so that children's expressions, such as GetWORD on the array,
			/// can be evaluated while the template is built.
			/// </summary>
			protected void ParseCurrentNode( XPathNavigator BDTNavigator )
			{
				bool ArrayFound = false;
				bool CurrentIndexFound = false;
				if ( BDTNavigator.MoveToAttribute( "Array", "" ) )
				{
					ArrayFound = true;
					m_Array = BDTNavigator.Value;
					BDTNavigator.MoveToParent();
				}

				if ( BDTNavigator.MoveToAttribute( "CurrentIndex", "" ) )
				{
					CurrentIndexFound = true;
					m_CurrentIndex = BDTNavigator.Value;
					BDTNavigator.MoveToParent();
				}
				
				string NewNamespace;
				if ( !TryGetNameSpaceNode( BDTNavigator, out NewNamespace ) )
				{
					NewNamespace = m_Namespace;
				}

				if ( !ArrayFound || !CurrentIndexFound )
				{
					throw new BDTInformationException( "Peek node must contain an array attribute and a CurrentIndex attribute.", BDTNavigator, 0, 0 );
				}


				if ( !TryGetNameSpaceNode( BDTNavigator, out NewNamespace ) )
				{
					NewNamespace = m_Namespace;
				}

				CBDTData ArrayData;
				CBDTData IndexData;
                List<byte> Temp = new List<byte>();
                for (int CurrentIndex = 0; CurrentIndex < 1000; CurrentIndex++)
                    Temp.Add((byte)CurrentIndex);

                ArrayData = new CBDTData(Temp);
				IndexData = new CBDTData( 0,8 );


				AddVariable( new CBDTVariable( m_Array, NewNamespace ), ArrayData );
				AddVariable( new CBDTVariable( m_CurrentIndex, NewNamespace ), IndexData );

				if ( BDTNavigator.MoveToFirstChild() )
				{
					ChildNode = m_BDTFile.RecursiveNavigateXML( BDTNavigator, NewNamespace, this, null );
					BDTNavigator.MoveToParent();
				}
			}
		}

		/// <summary>
		/// Fails the parse whenever its IfTrue expression is nonzero, and reports Message through
		/// ParsingError.
		/// </summary>
		protected class CBDTDFailNode : CBDTNode
		{
			private string m_IfTrue;
			private string m_Message;

			public CBDTDFailNode( CBDTFile BDTFile, XPathNavigator CurNode, CBDTNode ParentNode, CBDTNode ChildNode, CBDTNode PreviousSiblingNode, CBDTNode NextSiblingNode, string Namespace )
				: base ( BDTFile, ParentNode, ChildNode, PreviousSiblingNode, NextSiblingNode, Namespace )
			{
				ParseCurrentNode( CurNode);
			}

			protected CBDTDFailNode( CBDTDFailNode ToCopy) : base( (CBDTNode)ToCopy )
			{
				m_IfTrue = ToCopy.m_IfTrue;
				m_Message = ToCopy.m_Message;
			}

			protected override CBDTNode Copy()
			{
				CBDTDFailNode CopyNode = new CBDTDFailNode( this );
				return CopyNode;
			}

            public override bool ParseBDTDatalinkFile(List<byte> BDTFile, ref int CurIndex)
			{
				bool Success = !PerformTest();

				if ( !Success )
				{
					m_BDTFile.ParsingError( string.Format("Failure node caused failure ({0})", m_Message ), CurIndex, 0 );
				}

				return Success;
			}

			protected bool PerformTest()
			{
				bool Success = ParseValueAsBoolean( m_IfTrue );

				return Success;
			}

			protected void ParseCurrentNode( XPathNavigator BDTNavigator )
			{
				m_Message = string.Empty;

				if ( BDTNavigator.MoveToAttribute( "IfTrue", "" ) )
				{
					m_IfTrue = BDTNavigator.Value;
					ParseValueAsBoolean( m_IfTrue );
					BDTNavigator.MoveToParent();
				}
				else
				{
					throw new BDTInformationException( "Fail node must contain a IfTrue attribute.", BDTNavigator, 0, 0 );
				}

				if ( BDTNavigator.MoveToAttribute( "Message", "" ) )
				{
					m_Message = BDTNavigator.Value;
					BDTNavigator.MoveToParent();
				}
			}
		}
		#endregion

		#endregion

		#region Static Member Variables

		/// <summary>
		/// Names of the data records that every file that is not a stub must define. Parse keys
		/// files by the value of the BlockID record.
		/// </summary>
		public static string BLOCKID = "BlockID";
		public static string RECORDID = "RecordID";
		public static string HEADERS = "Headers";
		public static string DATAREPRESENTATIONTYPES = "DataRepresentatonTypes";
		#endregion

		#region Static Methods
		/// <summary>
		/// Builds every BDTFile in dependency order, adding each to CBDTFiles so that later imports
		/// can find it. Files that are not stubs are keyed by their BlockID value read as a UInt32.
		/// Two files with the same BlockID make Dictionary.Add throw ArgumentException.
		/// </summary>
		public static void Parse( string XMLFile, IObjectFactoryV1 ObjectCreator, IPluginDatabaseInterfaceV1 Database, out Dictionary<uint, CBDTFile> BDTFiles )
		{
			Dictionary<string, CBDTFile> CBDTFiles = new Dictionary<string, CBDTFile>();
            List<XmlNode> AllNodes = new List<XmlNode>();
            CBDTFile BDTFile;
			CBDTData BlockIDData;
			
			BDTFiles = new Dictionary<uint,CBDTFile>();

			SortNodesByDependency( XMLFile, out AllNodes );

			foreach ( XmlNode BDTxml in AllNodes )
			{
				BDTFile = new CBDTFile( BDTxml, CBDTFiles, ObjectCreator,Database );

				CBDTFiles.Add( BDTFile.m_DocumentID, BDTFile );

				// The BlockID lookup searches every namespace, using the default path from
				// GetIndexesFromEmptyList.
				if ( !BDTFile.m_FileStub && BDTFile.TryGetCBDTData( BLOCKID, out BlockIDData ) )
				{
                    BDTFiles.Add(CConversions.ListToUInt32(BlockIDData.GetAllData(), true), BDTFile);
				}
			}
		}
		#endregion

		#region Public Methods

		/// <summary>
		/// Entry point for decoding one record. The template itself is not changed because the
		/// parser works on a copy.
		/// </summary>
		public bool TryParse( List<byte> BDTFile, out CBDTFileParser Parser )
		{
			return CBDTFileParserInstantiator.TryLoadFile( this, BDTFile, out Parser );
		}

		public string DocumentID
		{
			get
			{
				return m_DocumentID;
			}
		}

		/// <summary>
		/// Shares the file dictionary, copies the node tree into this object, and deep-copies every
		/// namespace and variable.
		/// </summary>
		public CBDTFile( CBDTFile ToCopy )
		{
			m_BDTFiles = ToCopy.m_BDTFiles;
			m_BDTRecords = CBDTNode.Copy( ToCopy.m_BDTRecords, null, this );
			m_DocumentID = ToCopy.m_DocumentID;
			m_FileStub = ToCopy.m_FileStub;
			m_GlobalVariables = new Dictionary<string, Dictionary<string, CBDTDataDimensionedArray>>( ToCopy.m_GlobalVariables.Count );
			m_ObjectCreator = ToCopy.m_ObjectCreator;
			m_Database = ToCopy.m_Database;

			foreach ( KeyValuePair<string, Dictionary<string, CBDTDataDimensionedArray>> NamespaceEntry in ToCopy.m_GlobalVariables )
			{
				Dictionary<string, CBDTDataDimensionedArray> NamespaceDictionary = new Dictionary<string, CBDTDataDimensionedArray>();
				m_GlobalVariables.Add( NamespaceEntry.Key, NamespaceDictionary );

				foreach ( KeyValuePair<string, CBDTDataDimensionedArray> VariableEntry in NamespaceEntry.Value )
					NamespaceDictionary.Add( VariableEntry.Key, new CBDTDataDimensionedArray( VariableEntry.Value ) );
			}
		}
		#endregion

		#region Protected Methods


		/// <summary>
		/// Leaves the tree, document ID and file dictionary unset for derived types, which assign
		/// them themselves.
		/// </summary>
		protected CBDTFile( IObjectFactoryV1 ObjectCreator, IPluginDatabaseInterfaceV1 Database )
		{
			m_GlobalVariables = new Dictionary<string, Dictionary<string, CBDTDataDimensionedArray>>();
            m_ObjectCreator = ObjectCreator;
            m_Database = Database;
		}

        /// <summary>
        /// Read by ReplaceVariablesWithValues to decide whether a missing value falls back to 1.
        /// </summary>
        protected virtual bool FileLoadParsing
        {
            get
            {
                return true;
            }
        }

		/// <summary>
		/// Throws with the build navigator, which is set only while ParseXML runs. Derived classes
		/// may override this to report errors without throwing.
		/// </summary>
		protected virtual void ParsingError(string Description, int Location, int Count)
		{
			throw new BDTInformationException( Description, m_BDTNavigator, Location, Count );
		}

		protected virtual void ParsingError(string Description, System.Exception e, int Location, int Count)
		{
			throw new BDTInformationException( Description, e, m_BDTNavigator, Location, Count );
		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Builds one file from its element. BDTFiles must already hold every file this one
		/// imports.
		/// </summary>
		private CBDTFile( XmlNode BDTXMLNode, Dictionary<string, CBDTFile> BDTFiles, IObjectFactoryV1 ObjectCreator, IPluginDatabaseInterfaceV1 Database )
		{
			if ( BDTXMLNode == null )
			{
				throw new ArgumentNullException( "BDTXMLFile" );
			}

			if ( BDTFiles == null )
			{
				throw new ArgumentNullException( "BDTFiles" );
			}

			m_GlobalVariables = new Dictionary<string, Dictionary<string, CBDTDataDimensionedArray>>();
			m_BDTFiles = BDTFiles;
			
			m_ObjectCreator = ObjectCreator;
			m_Database = Database;
			
			ParseXML( BDTXMLNode );
		}

		/// <summary>
		/// Loads the XML and collects every BDTFile element, placing each one after its header and
		/// imported files. Parse builds the files in the order of Nodes, so this order is what lets
		/// imports be found.
		/// </summary>
		static private void SortNodesByDependency( string XMLFile, out List<XmlNode> Nodes )
		{
			XmlDocument Doc = new XmlDocument();
			Dictionary<string, XmlNode> IDNodes = new Dictionary<string, XmlNode>();
            Stack<string> CurrentNodeList = new Stack<string>();

			Doc.LoadXml( XMLFile );
			XmlNamespaceManager Namespaces = new XmlNamespaceManager( Doc.NameTable );
			Namespaces.AddNamespace( "bdt", "http://www.bdt.example" );

			foreach( XmlNode CurNode in Doc.SelectNodes( "//BDTFiles/BDTFile" ) )
			{
				RecursiveSortNodesByDependency( Namespaces, CurNode, IDNodes, CurrentNodeList );
			}

			Nodes = new List<XmlNode>( IDNodes.Values );
		}

		/// <summary>
		/// Depth-first visit. CurrentNodeList holds the IDs on the current path, so meeting one of
		/// them again means a cycle. IDs already placed are skipped. Example: if A imports B and B
		/// names C as its header, the order is C, B, A.
		/// </summary>
		static private void RecursiveSortNodesByDependency( XmlNamespaceManager Namespaces, XmlNode CurNode, Dictionary<string, XmlNode> IDToNode, Stack<string> CurrentNodeList )
		{
			XmlNodeList Children;
			XmlNodeList Parent;
			string ID;
            string Header = null;
			XmlAttribute IDAttribute = CurNode.Attributes[ "ID" ];
			XmlAttribute HeaderReference = CurNode.Attributes[ "Header" ];

			if ( IDAttribute == null )
			{
				throw new BDTInformationException( "Every BDT file must contain an ID: " + CurNode.OuterXml, 0, 0 );
			}
			
			ID = IDAttribute.Value;

			if ( CurrentNodeList.Contains( ID ) )
			{
				throw new BDTInformationException( "Circular dependency detected: " + ID + ". This is caused by import nodes and headers that reference something that references them.", 0, 0 );
			}

			CurrentNodeList.Push( ID );

			if (HeaderReference != null)
				Header = HeaderReference.Value;

			if ( !IDToNode.ContainsKey(ID) )
			{
				Children = CurNode.SelectNodes( string.Format( "descendant::bdt:Import", ID ), Namespaces);

				// A file with no header and no imports can be placed at once.
				if ( Children.Count == 0 && Header == null )
				{
					IDToNode.Add( ID, CurNode );
				}
				else
				{
					if (Header != null)
					{
						// The header must match exactly one BDTFile ID, and it is visited before
						// this file is placed.
						Parent = CurNode.OwnerDocument.SelectNodes( string.Format( "//BDTFiles/BDTFile[@ID='{0}']", Header ), Namespaces );
						if ( Parent.Count == 0 )
						{
							throw new BDTInformationException( "Dependency not found: " + CurNode.InnerText, 0, 0 );
						}

						if ( Parent.Count > 1 )
						{
							throw new BDTInformationException( "Duplicate IDs found in list of BDT files: " + CurNode.InnerText, 0, 0 );
						}

						RecursiveSortNodesByDependency( Namespaces, Parent[ 0 ], IDToNode, CurrentNodeList );
					}

					foreach ( XmlNode ParentNode in Children )
					{
						// Each import's text must match exactly one BDTFile ID as well.
						Parent = ParentNode.OwnerDocument.SelectNodes( string.Format( "//BDTFiles/BDTFile[@ID='{0}']", ParentNode.InnerText ), Namespaces );
						if ( Parent.Count == 0 )
						{
							throw new BDTInformationException( "Dependency not found: " + ParentNode.InnerText, 0, 0 );
						}

						if ( Parent.Count > 1 )
						{
							throw new BDTInformationException( "Duplicate IDs found in list of BDT files: " + ParentNode.InnerText, 0, 0 );
						}

						RecursiveSortNodesByDependency( Namespaces, Parent[ 0 ], IDToNode, CurrentNodeList );
					}

					IDToNode.Add( ID, CurNode );
				}
			}

			// The ID is popped on every path that does not throw, so sibling files can refer to it
			// again.
			CurrentNodeList.Pop();
		}

		/// <summary>
		/// Checks the element's ID, its optional FileStub boolean and its bdt namespace
		/// declaration, then builds the tree from the first child with the document ID as
		/// namespace. A file that is not a stub must define BlockID and RecordID.
		/// </summary>
		private void ParseXML( XmlNode BDTXMLNode )
		{
			XmlAttribute BDTID;

			if ( BDTXMLNode == null )
			{
				throw new BDTInformationException( "No BDTFile node found in XML document.", 0, 0 );
			}

			if ( BDTXMLNode.Attributes == null )
			{
				throw new BDTInformationException( "Error parsing BDTFile node attributes.", 0,0 );
			}

			BDTID = BDTXMLNode.Attributes[ "ID" ];

			if ( BDTID == null )
			{
				throw new BDTInformationException( "No ID attribute found in the BDTFile node.  The BDT File must have an ID for identification.", 0, 0 );
			}

            m_FileStub = false;
            XmlAttribute FileStubXML = BDTXMLNode.Attributes["FileStub"];

            // bool.TryParse accepts only true or false, in any letter case.
            if (FileStubXML != null && !bool.TryParse(FileStubXML.Value, out m_FileStub))
            {
                throw new BDTInformationException("FileStub attribute must be a boolean value.", 0, 0);
            }

			m_DocumentID = BDTID.Value;
			m_BDTNavigator = BDTXMLNode.CreateNavigator();

			// The navigator moves to the namespace node to check its URI and then returns to the
			// element.
			if ( !m_BDTNavigator.MoveToNamespace( "bdt" ) || m_BDTNavigator.Value != "http://www.bdt.example" )
			{
				throw new BDTInformationException( "The BDTFile node must contain a bdt namespace with URI http://www.bdt.example", 0, 0 );
			}

			m_BDTNavigator.MoveToParent();
			m_BDTNavigator.MoveToFirstChild();

			// Node constructors store placeholders while the tree is built, which the BlockID and
			// RecordID checks below depend on.
			m_BDTRecords = RecursiveNavigateXML( m_BDTNavigator, null, null );

			if ( !this.m_FileStub )
			{
                // Unqualified lookup: the record may be in any namespace, not just the document's.
                if (!ContainsVariable(BLOCKID))
                {
                    throw new BDTInformationException("The BDTFile file must contain a BlockID data record for identification.", 0, 0);
                }

                if (!ContainsVariable(RECORDID))
                {
                    throw new BDTInformationException("The BDTFile file must contain a RecordID data record for identification.", 0, 0);
                }
			}

			m_BDTNavigator = null;
		}

		/// <summary>
		/// Builds one sibling chain. The first call takes the navigator's current node, and each
		/// later call moves to the next sibling first. The chain ends with null. Each node
		/// constructor reads its own attributes, and container nodes build their children the same
		/// way and return the navigator to the element.
		/// </summary>
		private CBDTNode RecursiveNavigateXML( XPathNavigator BDTNavigator, string Namespace, CBDTNode ParentNode, CBDTNode PreviousSibling )
		{
			CBDTNode CurrentNode = null;
			bool MoveSuccess = BDTNavigator.IsNode;
			
			if ( PreviousSibling != null )
			{
				MoveSuccess = BDTNavigator.MoveToNext();
			}

			if ( MoveSuccess )
			{
                if (BDTNavigator.Name == "bdt:Variable" || BDTNavigator.Name == "bdt:Data")
				{
					CurrentNode = new CBDTDataNode( this, BDTNavigator, ParentNode, null, PreviousSibling, null, Namespace );
					CurrentNode.NextSiblingNode = RecursiveNavigateXML( BDTNavigator, Namespace, ParentNode, CurrentNode );
				}
                else if (BDTNavigator.Name == "bdt:Import")
				{
					CurrentNode = new CBDTImportNode( this, BDTNavigator, ParentNode, null, PreviousSibling, null, Namespace );
					CurrentNode.NextSiblingNode = RecursiveNavigateXML( BDTNavigator, Namespace, ParentNode, CurrentNode );
				}
                else if (BDTNavigator.Name == "bdt:List")
				{
					CurrentNode = new CBDTListNode( this, BDTNavigator, ParentNode, null, PreviousSibling, null, Namespace );
					CurrentNode.NextSiblingNode = RecursiveNavigateXML( BDTNavigator, Namespace, ParentNode, CurrentNode );
				}
                else if (BDTNavigator.Name == "bdt:If" || BDTNavigator.Name == "bdt:ElseIf" || BDTNavigator.Name == "bdt:Else")
				{
					CurrentNode = new CBDTIfNode( this, BDTNavigator, ParentNode, null, PreviousSibling, null, Namespace );
					CurrentNode.NextSiblingNode = RecursiveNavigateXML( BDTNavigator, Namespace, ParentNode, CurrentNode );
				}
                else if (BDTNavigator.Name == "bdt:Operation")
				{
					CurrentNode = new CBDTOperationNode( this, BDTNavigator, ParentNode, null, PreviousSibling, null, Namespace );
					CurrentNode.NextSiblingNode = RecursiveNavigateXML( BDTNavigator, Namespace, ParentNode, CurrentNode );
				}
                else if (BDTNavigator.Name == "bdt:Peek")
				{
					CurrentNode = new CBDTPeekNode( this, BDTNavigator, ParentNode, null, PreviousSibling, null, Namespace );
					CurrentNode.NextSiblingNode = RecursiveNavigateXML( BDTNavigator, Namespace, ParentNode, CurrentNode );
				}
                else if (BDTNavigator.Name == "bdt:Fail")
				{
					CurrentNode = new CBDTDFailNode( this, BDTNavigator, ParentNode, null, PreviousSibling, null, Namespace );
					CurrentNode.NextSiblingNode = RecursiveNavigateXML( BDTNavigator, Namespace, ParentNode, CurrentNode );
				}
				else
				{
					throw new BDTInformationException( "Unrecognized type.", BDTNavigator, 0, 0 );
				}
			}

			return CurrentNode;
		}

		/// <summary>
		/// Top-level records use the document ID as their namespace.
		/// </summary>
		private CBDTNode RecursiveNavigateXML( XPathNavigator BDTNavigator, CBDTNode ParentNode, CBDTNode PreviousSibling )
		{
			return RecursiveNavigateXML( BDTNavigator, DocumentID, ParentNode, PreviousSibling );
		}

		/// <summary>
		/// Default path for calls that give no indexes: the root's first list-index entry, or {0}
		/// when there is no root or its path is empty.
		/// </summary>
		protected int[] GetIndexesFromEmptyList()
		{
			int[] Indexes = null;

			//There is no index specified for this variable. Use the first value of the list index.  If list index is empty use {0}.
			if ( m_BDTRecords != null && m_BDTRecords.ListIndex.Count > 0 )
			{
				Indexes = new int[1];
				Indexes[ 0 ] = m_BDTRecords.ListIndex[0];
			}
			else
			{
				Indexes = new int[1];
			}

			return Indexes;
		}

		/// <summary>
		/// Counts the namespaces that define the name. A count above 1 makes unqualified references
		/// ambiguous.
		/// </summary>
		protected int GetVariableCount( string VariableName )
		{
			int Count = 0;

			foreach ( Dictionary<string, CBDTDataDimensionedArray> Dic in m_GlobalVariables.Values )
			{
				if ( Dic.ContainsKey( VariableName ) )
					++Count;
			}

			return Count;
		}

		/// <summary>
		/// Searches every namespace and returns the first value found at the path.
		/// </summary>
		protected bool TryGetCBDTData( string VariableName, out CBDTData BDTData, params int[] Indexes )
		{
			bool Success = false;
			BDTData = null;

			if ( Indexes.Length == 0 )
			{
				Indexes = GetIndexesFromEmptyList();
			}

			foreach ( Dictionary<string, CBDTDataDimensionedArray> Dic in m_GlobalVariables.Values )
			{
				CBDTDataDimensionedArray DataArray;
				
				if ( Dic.TryGetValue( VariableName, out DataArray ) )
				{
					Success = DataArray.GetDataAt( out BDTData, Indexes );

					if ( Success )
						break;
				}
			}

			return Success;
		}

		/// <summary>
		/// Looks in the given namespace only. An unknown namespace or name gives false.
		/// </summary>
		protected bool TryGetCBDTData( string Namespace, string VariableName, out CBDTData BDTData, params int[] Indexes )
		{
			bool Success = false;
			BDTData = null;

			if ( Indexes.Length == 0 )
			{
				Indexes = GetIndexesFromEmptyList();
			}

			Dictionary<string, CBDTDataDimensionedArray> NamespaceDictionary;
			CBDTDataDimensionedArray ArrayOfBDTData;
			
			if ( m_GlobalVariables.TryGetValue( Namespace, out NamespaceDictionary ) )
				if ( NamespaceDictionary.TryGetValue( VariableName, out ArrayOfBDTData ) )
					Success = ArrayOfBDTData.GetDataAt( out BDTData, Indexes );

			return Success;
		}

		/// <summary>
		/// Same search as the unqualified TryGetCBDTData, with the value discarded.
		/// </summary>
		protected bool ContainsVariable( string VariableName, params int[] Indexes )
		{
			bool Success = false;

			if ( Indexes.Length == 0 )
			{
				Indexes = GetIndexesFromEmptyList();
			}

			foreach ( Dictionary<string, CBDTDataDimensionedArray> Dic in m_GlobalVariables.Values )
			{
				CBDTDataDimensionedArray DataArray;
				CBDTData BDTData;

				if ( Dic.TryGetValue( VariableName, out DataArray ) )
				{
					Success = DataArray.GetDataAt( out BDTData, Indexes );

					if ( Success )
						break;
				}
			}

			return Success;
		}

		protected bool ContainsVariable( string Namespace, string VariableName, params int[] Indexes )
		{
			bool Success = false;

			if ( Indexes.Length == 0 )
			{
				Indexes = GetIndexesFromEmptyList();
			}

			Dictionary<string, CBDTDataDimensionedArray> NamespaceDictionary;
			CBDTDataDimensionedArray ArrayOfBDTData;
			CBDTData BDTData;

			if ( m_GlobalVariables.TryGetValue( Namespace, out NamespaceDictionary ) )
			{
				if ( NamespaceDictionary.TryGetValue( VariableName, out ArrayOfBDTData ) )
					Success = ArrayOfBDTData.GetDataAt( out BDTData, Indexes );
			}

			return Success;
		}

		/// <summary>
		/// Removes the variable at every index path, not just one slot.
		/// </summary>
		protected void RemoveVariable( string Namespace, string VariableName )
		{
			Dictionary<string, CBDTDataDimensionedArray> NamespaceDictionary;

			if ( m_GlobalVariables.TryGetValue( Namespace, out NamespaceDictionary ) )
				NamespaceDictionary.Remove( VariableName );
		}
		
		/// <summary>
		/// Creates the namespace and the array as needed. A value already stored at the same path
		/// is reported, and if ParsingError returns, the new value replaces it.
		/// </summary>
		protected void AddVariable( string Namespace, string VariableName, CBDTData BDTData, params int[] Indexes )
		{
			if ( Indexes.Length == 0 )
			{
				Indexes = GetIndexesFromEmptyList();
			}

			Dictionary<string, CBDTDataDimensionedArray> NamespaceDictionary;

			if ( !m_GlobalVariables.TryGetValue( Namespace, out NamespaceDictionary) )
			{
				NamespaceDictionary = new Dictionary<string, CBDTDataDimensionedArray>();
				m_GlobalVariables.Add( Namespace, NamespaceDictionary );
			}

            CBDTDataDimensionedArray DimensionedData;

			if ( NamespaceDictionary.TryGetValue( VariableName, out DimensionedData ) )
			{
				CBDTData DataToReplace;

				if ( DimensionedData.GetDataAt( out DataToReplace, Indexes ) )
					ParsingError( "Variable " + VariableName + " already exists in the " + Namespace + " namespace." ,0,0);

			}
			else
			{
				DimensionedData = new CBDTDataDimensionedArray();
				NamespaceDictionary.Add( VariableName, DimensionedData );
			}

			DimensionedData.SetData( BDTData, Indexes );
		}

		/// <summary>
		/// Same as AddVariable without the duplicate check, so a later value overwrites an earlier
		/// one at the same path.
		/// </summary>
		protected void AddOrUpdateVariable(string Namespace, string VariableName, CBDTData BDTData, params int[] Indexes)
		{
			if (Indexes.Length == 0)
			{
				Indexes = GetIndexesFromEmptyList();
			}

			Dictionary<string, CBDTDataDimensionedArray> NamespaceDictionary;

			if (!m_GlobalVariables.TryGetValue(Namespace, out NamespaceDictionary))
			{
				NamespaceDictionary = new Dictionary<string, CBDTDataDimensionedArray>();
				m_GlobalVariables.Add(Namespace, NamespaceDictionary);
			}

			CBDTDataDimensionedArray DimensionedData;

			if (!NamespaceDictionary.TryGetValue(VariableName, out DimensionedData))
			{
				DimensionedData = new CBDTDataDimensionedArray();
				NamespaceDictionary.Add(VariableName, DimensionedData);
			}

			DimensionedData.SetData(BDTData, Indexes);
		}

		/// <summary>
		/// Writes into the first namespace that has the name, creating the slot if the path is new.
		/// A name found in no namespace changes nothing.
		/// </summary>
		protected void UpdateVariable(string VariableName, CBDTData BDTData, params int[] Indexes)
        {
			if (Indexes.Length == 0)
			{
				Indexes = GetIndexesFromEmptyList();
			}

            foreach ( Dictionary<string, CBDTDataDimensionedArray> Dic in m_GlobalVariables.Values )
            {
                CBDTDataDimensionedArray DimensionedData;

                if ( Dic.TryGetValue( VariableName, out DimensionedData ) )
                {
                    DimensionedData.SetData( BDTData, Indexes );
                    break;
                }
            }
        }
		#endregion
	}
	#endregion
}
