/*
 * Holds one calibration-step record in plain fields with no logic: each property reads or writes
 * its backing field directly and checks nothing, so an unset number stays 0 and an unset string
 * stays null.
 */
using System;

namespace ECMPlugin.VersionedData
{
	internal class CCalStepsBuffer
	{
		//private members
		private int m_StepID;
		/// <summary>
		/// ECMTag is unsigned 64-bit here, but signed long in CECMTagAttributeBuffer,
		/// CPIDValuesBuffer and CApplicationECMBuffer. Copying a tag between them needs an explicit
		/// cast, and tags above long.MaxValue do not fit the signed types.
		/// </summary>
		private UInt64	m_ECMTag;
		private long	m_CalID;
		private int		m_CalType;
		/// <summary>
		/// No relation between LastSteps and RepeatSteps is checked; either may be zero or
		/// negative.
		/// </summary>
		private int		m_LastSteps;
		private int		m_RepeatSteps;
		private string	m_CalName;
		private int		m_ToolID;
		private string	m_SpecialCal;

		public int StepID
		{
			get
			{
				return m_StepID;
			}
			set
			{
				m_StepID = value;
			}
		}
		public UInt64 ECMTag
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
		public long CalID
		{
			get
			{
				return m_CalID;
			}
			set
			{
				m_CalID = value;
			}
		}
		public int CalType
		{
			get
			{
				return m_CalType;
			}
			set
			{
				m_CalType = value;
			}
		}
		public int LastSteps
		{
			get
			{
				return m_LastSteps;
			}
			set
			{
				m_LastSteps = value;
			}
		}
		public int RepeatSteps
		{
			get
			{
				return m_RepeatSteps;
			}
			set
			{
				m_RepeatSteps = value;
			}
		}
		public string CalName
		{
			get
			{
				return m_CalName;
			}
			set
			{
				m_CalName = value;
			}
		}
		public int ToolID
		{
			get
			{
				return m_ToolID;
			}
			set
			{
				m_ToolID = value;
			}
		}
		public string SpecialCal
		{
			get
			{
				return m_SpecialCal;
			}
			set
			{
				m_SpecialCal = value;
			}
		}
	}
}
