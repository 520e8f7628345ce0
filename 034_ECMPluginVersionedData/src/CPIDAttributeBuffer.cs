/*
 * Holds the attribute record of one PID: data length and offset, update rate, read and write
 * security levels, unit and scale indices, write and graph limits, and a set of text flags. Each
 * property is a plain get/set pair over its field, with no conversion, defaulting or check. A
 * maintainer reading a flag or limit therefore gets exactly what the caller stored.
 */
namespace ECMPlugin.VersionedData
{
	internal class CPIDAttributeBuffer
	{
		//private members
		private int	  m_PIDTag;
		private short m_MaxDataLength;
		/// <summary>
		/// Signed, Metric, TattleTale, Encryption, FaultIDFlag, Override and LSBFirst are strings,
		/// not bools, so callers compare the stored text; nothing here parses them.
		/// </summary>
		private string m_Signed;
		private string m_Metric;
		private short m_UpdateRate;
		private short m_ReadSecurityLevel;
		private short m_WriteSecurityLevel;
		/// <summary>
		/// UnitIndex and ScaleIndex are raw shorts; nothing here bounds them or resolves what they
		/// index.
		/// </summary>
		private short m_UnitIndex;
		private short m_ScaleIndex;
		private string m_TattleTale;
		private string m_Encryption;
		/// <summary>
		/// No order is enforced between a minimum and its maximum. A WriteMinValue of 10 with a
		/// WriteMaxValue of 5 is stored as given, and the same holds for the graph and
		/// default-graph pairs.
		/// </summary>
		private int m_WriteMinValue;
		private int m_WriteMaxValue;	
		private int m_GraphMinValue;
		private int m_GraphMaxValue;
		private int m_DefaultGraphMinValue;
		private int m_DefaultGraphMaxValue;
		private string m_FaultIDFlag;
		private string m_Override;
		/// <summary>
		/// DataOffset is an int while MaxDataLength is a short, so arithmetic that mixes them
		/// widens to int.
		/// </summary>
		private int m_DataOffset;
		private string m_LSBFirst;
		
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
		public short MaxDataLength
		{
			get
			{
				return m_MaxDataLength;
			}
			set
			{
				m_MaxDataLength = value;
			}
		}
		public string Signed
		{
			get
			{
				return m_Signed;
			}
			set
			{
				m_Signed = value;
			}
		}
		public string Metric
		{
			get
			{
				return m_Metric;
			}
			set
			{
				m_Metric = value;
			}
		}
		public short UpdateRate
		{
			get
			{
				return m_UpdateRate;
			}
			set
			{
				m_UpdateRate = value;
			}
		}
		public short ReadSecurityLevel
		{
			get
			{
				return m_ReadSecurityLevel;
			}
			set
			{
				m_ReadSecurityLevel = value;
			}
		}
		public short WriteSecurityLevel
		{
			get
			{
				return m_WriteSecurityLevel;
			}
			set
			{
				m_WriteSecurityLevel = value;
			}
		}
		public short UnitIndex
		{
			get
			{
				return m_UnitIndex;
			}
			set
			{
				m_UnitIndex = value;
			}
		}
		public short ScaleIndex
		{
			get
			{
				return m_ScaleIndex;
			}
			set
			{
				m_ScaleIndex = value;
			}
		}
		public string TattleTale
		{
			get
			{
				return m_TattleTale;
			}
			set
			{
				m_TattleTale = value;
			}
		}
		public string Encryption
		{
			get
			{
				return m_Encryption;
			}
			set
			{
				m_Encryption = value;
			}
		}
		public int WriteMinValue
		{
			get
			{
				return m_WriteMinValue;
			}
			set
			{
				m_WriteMinValue = value;
			}
		}
		public int WriteMaxValue
		{
			get
			{
				return m_WriteMaxValue;
			}
			set
			{
				m_WriteMaxValue = value;
			}
		}
		public int GraphMinValue
		{
			get
			{
				return m_GraphMinValue;
			}
			set
			{
				m_GraphMinValue = value;
			}
		}
		public int GraphMaxValue
		{
			get
			{
				return m_GraphMaxValue;
			}
			set
			{
				m_GraphMaxValue = value;
			}
		}
		public int DefaultGraphMinValue
		{
			get
			{
				return m_DefaultGraphMinValue;
			}
			set
			{
				m_DefaultGraphMinValue = value;
			}
		}
		public int DefaultGraphMaxValue
		{
			get
			{
				return m_DefaultGraphMaxValue;
			}
			set
			{
				m_DefaultGraphMaxValue = value;
			}
		}
		public string FaultIDFlag
		{
			get
			{
				return m_FaultIDFlag;
			}
			set
			{
				m_FaultIDFlag = value;
			}
		}
		public string Override
		{
			get
			{
				return m_Override;
			}
			set
			{
				m_Override = value;
			}
		}
		public int DataOffset
		{
			get
			{
				return m_DataOffset;
			}
			set
			{
				m_DataOffset = value;
			}
		}
		public string LSBFirst
		{
			get
			{
				return m_LSBFirst;
			}
			set
			{
				m_LSBFirst = value;
			}
		}
	}
}
