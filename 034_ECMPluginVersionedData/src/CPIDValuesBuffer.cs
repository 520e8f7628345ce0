/*
 * Holds the record types for PID values, qualified data, diagnostic codes, applications,
 * simulation nodes, BDT definitions and files, and calibration commands. Each is a plain get/set
 * class with no logic. Four of them mark every property with DBField, passing a flag and a
 * composite format string. In each of those four, the properties flagged true come first and the
 * rest are flagged false. The format string decides whether the value is placed inside single
 * quotes.
 */
using System;

namespace ECMPlugin.VersionedData
{
	/// <summary>
	/// Holds one PID value tied to an ECM. PIDTag and ECMTag carry the flag true; Value carries
	/// false.
	/// </summary>
	public class CPIDValuesBuffer
	{
		//private members
		private int m_PIDTag;
		private long m_ECMTag;
		private string m_Value;

		/// <summary>
		/// "{0:d}" formats an int as plain decimal digits: a PIDTag of 1234 gives 1234 and -5 gives
		/// -5, with no quotes or group separators.
		/// </summary>
		[DBField(true,"{0:d}")]
		public int PIDTag
		{
			get
			{
				return m_PIDTag;
			}
			set
			{
				m_PIDTag = value;
			}
		}
		/// <summary>
		/// Unlike PIDTag, the digits are wrapped in single quotes, so an ECMTag of 77 gives '77'.
		/// </summary>
		[DBField(true,"'{0:d}'")]
		public long ECMTag
		{
			get
			{
				return m_ECMTag;
			}
			set
			{
				m_ECMTag = value;
			}
		}
		/// <summary>
		/// The string is placed between single quotes, so a Value of abc gives 'abc'.
		/// </summary>
		[DBField(false,"'{0}'")]
		public string Value
		{
			get
			{
				return m_Value;
			}
			set
			{
				m_Value = value;
			}
		}
	}

	/// <summary>
	/// Has the same shape as CPIDValuesBuffer, with an unquoted int DataType flagged true in place
	/// of the quoted ECMTag.
	/// </summary>
	public class CQualifiedDataBuffer
	{
		//private members
		private int m_PIDTag;
		private int m_DataType;
		private string m_Value;

		[DBField(true,"{0:d}")]
		public int PIDTag
		{
			get
			{
				return m_PIDTag;
			}
			set
			{
				m_PIDTag = value;
			}
		}
		[DBField(true,"{0:d}")]
		public int DataType
		{
			get
			{
				return m_DataType;
			}
			set
			{
				m_DataType = value;
			}
		}
		[DBField(false,"'{0}'")]
		public string Value
		{
			get
			{
				return m_Value;
			}
			set
			{
				m_Value = value;
			}
		}
	}

	/// <summary>
	/// A diagnostic code record with DBField on every property: CID and FMI are flagged true and
	/// the other nine false. Ints use "{0:d}", the two timestamps use a quoted date pattern, and
	/// HistogramData uses a quoted string.
	/// </summary>
	public class CUserDBDiagnosticCodesBuffer
	{
		//private members
		private int m_CID;
		private int m_FMI;
		private int m_Status;
		private int m_Count;
		private int m_First;
		private int m_Last;
		private int m_SecLvL;
		private DateTime m_RTCFirst;
		private DateTime m_RTCLast;
		private int m_ActivationTime;
		private string m_HistogramData;

		[DBField(true,"{0:d}")]
		public int CID
		{
			get
			{
				return m_CID;
			}
			set
			{
				m_CID = value;
			}
		}
		[DBField(true,"{0:d}")]
		public int FMI
		{
			get
			{
				return m_FMI;
			}
			set
			{
				m_FMI = value;
			}
		}
		[DBField(false,"{0:d}")]
		public int Status
		{
			get
			{
				return m_Status;
			}
			set
			{
				m_Status = value;
			}
		}
		[DBField(false,"{0:d}")]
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
		[DBField(false,"{0:d}")]
		public int First
		{
			get
			{
				return m_First;
			}
			set
			{
				m_First = value;
			}
		}
		[DBField(false,"{0:d}")]
		public int Last
		{
			get
			{
				return m_Last;
			}
			set
			{
				m_Last = value;
			}
		}
		[DBField(false,"{0:d}")]
		public int SecLvL
		{
			get
			{
				return m_SecLvL;
			}
			set
			{
				m_SecLvL = value;
			}
		}
		/// <summary>
		/// HH is the 24-hour clock, so 14:30 formats as "14:30:00" and 02:30 as "02:30:00".
		/// The month comes first, so 03/04 means March 4.
		/// </summary>
		[DBField(false,"'{0:MM/dd/yyyy HH:mm:ss}'")]
		public DateTime RTCFirst
		{
			get
			{
				return m_RTCFirst;
			}
			set
			{
				m_RTCFirst = value;
			}
		}
		/// <summary>
		/// Uses the same pattern as RTCFirst. In a .NET custom format, '/' and ':' stand for the
		/// culture's date and time separators, so a culture whose date separator is '.' gives dots
		/// instead of slashes. An unset value stays DateTime.MinValue.
		/// </summary>
		[DBField(false,"'{0:MM/dd/yyyy HH:mm:ss}'")]
		public DateTime RTCLast
		{
			get
			{
				return m_RTCLast;
			}
			set
			{
				m_RTCLast = value;
			}
		}
		[DBField(false,"{0:d}")]
		public int ActivationTime
		{
			get
			{
				return m_ActivationTime;
			}
			set
			{
				m_ActivationTime = value;
			}
		}
		/// <summary>
		/// Placed in quotes like Value in CPIDValuesBuffer: abc gives 'abc'.
		/// </summary>
		[DBField(false,"'{0}'")]
		public string HistogramData
		{
			get
			{
				return m_HistogramData;
			}
			set
			{
				m_HistogramData = value;
			}
		}
	}

	/// <summary>
	/// Has the same fields and types as CUserDBDiagnosticCodesBuffer plus a leading int DiagCodeID,
	/// but no DBField attributes. Copying between the two is a property-by-property assignment with
	/// no conversion.
	/// </summary>
	public class CMainDBDiagnosticCodesBuffer
	{
		//private members
		private int m_DiagCodeID;
		private int m_CID;
		private int m_FMI;
		private int m_Status;
		private int m_Count;
		private int m_First;
		private int m_Last;
		private int m_SecLvL;
		private DateTime m_RTCFirst;
		private DateTime m_RTCLast;
		private int m_ActivationTime;
		private string m_HistogramData;

		/// <summary>
		/// Same int type as CApplicationDiagnosticCodesBuffer.DiagCodeID, so the two compare
		/// directly.
		/// </summary>
		public int DiagCodeID
		{
			get
			{
				return m_DiagCodeID;
			}
			set
			{
				m_DiagCodeID = value;
			}
		}
		public int CID
		{
			get
			{
				return m_CID;
			}
			set
			{
				m_CID = value;
			}
		}
		public int FMI
		{
			get
			{
				return m_FMI;
			}
			set
			{
				m_FMI = value;
			}
		}
		public int Status
		{
			get
			{
				return m_Status;
			}
			set
			{
				m_Status = value;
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
		public int First
		{
			get
			{
				return m_First;
			}
			set
			{
				m_First = value;
			}
		}
		public int Last
		{
			get
			{
				return m_Last;
			}
			set
			{
				m_Last = value;
			}
		}
		public int SecLvL
		{
			get
			{
				return m_SecLvL;
			}
			set
			{
				m_SecLvL = value;
			}
		}
		public DateTime RTCFirst
		{
			get
			{
				return m_RTCFirst;
			}
			set
			{
				m_RTCFirst = value;
			}
		}
		public DateTime RTCLast
		{
			get
			{
				return m_RTCLast;
			}
			set
			{
				m_RTCLast = value;
			}
		}
		public int ActivationTime
		{
			get
			{
				return m_ActivationTime;
			}
			set
			{
				m_ActivationTime = value;
			}
		}
		public string HistogramData
		{
			get
			{
				return m_HistogramData;
			}
			set
			{
				m_HistogramData = value;
			}
		}
	}

	/// <summary>
	/// Holds an application's int ID with its name and description text, in plain fields only.
	/// </summary>
	public class CApplicationBuffer
	{
		//private members
		private int m_ApplicationID;
		private string m_Name;
		private string m_Description;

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
	}

	/// <summary>
	/// ECMTag is a signed long. Datalink is a byte, so it holds 0 to 255. SimulationNode is an int,
	/// like CDataSimulationBuffer.SimulationNode.
	/// </summary>
	public class CApplicationECMBuffer
	{
		//private members
		private long m_ECMTag;
		private byte m_Datalink;
		private int m_SimulationNode;

		public long ECMTag
		{
			get
			{
				return m_ECMTag;
			}
			set
			{
				m_ECMTag = value;
			}
		}
		public byte Datalink
		{
			get
			{
				return m_Datalink;
			}
			set
			{
				m_Datalink = value;
			}
		}
		public int SimulationNode
		{
			get
			{
				return m_SimulationNode;
			}
			set
			{
				m_SimulationNode = value;
			}
		}
	}

	/// <summary>
	/// Holds only a DiagCodeID.
	/// </summary>
	public class CApplicationDiagnosticCodesBuffer
	{
		//private members
		private int m_DiagCodeID;

		public int DiagCodeID
		{
			get
			{
				return m_DiagCodeID;
			}
			set
			{
				m_DiagCodeID = value;
			}
		}
	}

	/// <summary>
	/// A simulation node with its ParentNode, both ints. The setters accept any int, including a
	/// ParentNode equal to SimulationNode.
	/// </summary>
	public class CDataSimulationBuffer
	{
		//private members
		private int m_SimulationNode;
		private int m_ParentNode;
		/// <summary>
		/// Include and Arguments are free strings stored without parsing.
		/// </summary>
		private string m_Include;
		private int m_DefinitionID;
		private int m_FunctionID;
		private string m_Arguments;

		public int SimulationNode
		{
			get
			{
				return m_SimulationNode;
			}
			set
			{
					m_SimulationNode = value;
				}
		}
		public int ParentNode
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
		public string Include
		{
			get
			{
				return m_Include;
			}
			set
			{
				m_Include = value;
			}
		}
		public int DefinitionID
		{
			get
			{
				return m_DefinitionID;
			}
			set
			{
				m_DefinitionID = value;
			}
		}
		public int FunctionID
		{
			get
			{
				return m_FunctionID;
			}
			set
			{
				m_FunctionID = value;
			}
		}
		public string Arguments
		{
			get
			{
				return m_Arguments;
			}
			set
			{
				m_Arguments = value;
			}
		}
	}

	/// <summary>
	/// Pairs a string BDTID with its Definition text.
	/// </summary>
	public class CBDTDefinitionBuffer
	{
		//private members
		private string m_BDTID;
		private string m_Definition;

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
	}
	
	/// <summary>
	/// The int keys BlockID and Index are flagged true and unquoted; File is flagged false and
	/// quoted. For BlockID 3, Index 0 and File a.bin the formats give 3, 0 and 'a.bin'.
	/// </summary>
	public class CBDTFileBuffer
	{
		//private members
		private int m_BlockID;
		private int m_Index;
		private string m_File;

		[DBField(true,"{0:d}")]
		public int BlockID
		{
			get
			{
				return m_BlockID;
			}
			set
			{
				m_BlockID = value;
			}
		}
		[DBField(true,"{0:d}")]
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
		[DBField(false,"'{0}'")]
		public string File
		{
			get
			{
				return m_File;
			}
			set
			{
				m_File = value;
			}
		}
	}

	#region CCalibrationCommandsBuffer Class
	/// <summary>
	/// Holds calibration command text for one feature step and state. StepNumber is an int here and
	/// a short in CFeatureGroupItemsBuffer; FeatureID is a short in both.
	/// </summary>
	public class CCalibrationCommandsBuffer
	{
		//private members
		private string m_FeatureTag;
		private short m_FeatureID;
		private int m_StepNumber;
		private int m_State;
		private string m_Commands;

		public string FeatureTag
		{
			get
			{
				return m_FeatureTag;
			}
			set
			{
				m_FeatureTag = value;
			}
		}
		public short FeatureID
		{
			get
			{
				return m_FeatureID;
			}
			set
			{
				m_FeatureID = value;
			}
		}
		public int StepNumber
		{
			get
			{
				return m_StepNumber;
			}
			set
			{
				m_StepNumber = value;
			}
		}
		public int State
		{
			get
			{
				return m_State;
			}
			set
			{
				m_State = value;
			}
		}
		public string Commands
		{
			get
			{
				return m_Commands;
			}
			set
			{
				m_Commands = value;
			}
		}
	}
	#endregion
}
