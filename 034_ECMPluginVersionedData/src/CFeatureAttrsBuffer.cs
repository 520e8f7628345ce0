/*
 * Holds three feature records in plain fields. CFeatureAttrsBuffer adds calibration fields to a
 * FeatureTag and FeatureID pair, CFeatureBuffer holds only that pair, and CFeatureGroupItemsBuffer
 * ties a feature and step to an item. None of them references another; any link runs through the
 * FeatureTag, FeatureID and ItemTag values that callers set.
 */
namespace ECMPlugin.VersionedData
{
	/// <summary>
	/// Internal, so it can be used only inside this assembly, while the other two types in this
	/// file are public.
	/// </summary>
	internal class CFeatureAttrsBuffer
	{
		//private members
		private string m_FeatureTag;
		private short m_FeatureID;
		private short m_CalDiagID;
		private short m_NumCalSteps;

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
		public short CalDiagID
		{
			get
			{
				return m_CalDiagID;
			}
			set
			{
				m_CalDiagID = value;
			}
		}
		/// <summary>
		/// A short with no check against the steps a caller actually supplies.
		/// </summary>
		public short NumCalSteps
		{
			get
			{
				return m_NumCalSteps;
			}
			set
			{
				m_NumCalSteps = value;
			}
		}
	}

	public class CFeatureBuffer
	{
		//private members
		private string m_FeatureTag;
		private short m_FeatureID;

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
	}

	public class CFeatureGroupItemsBuffer
	{
		//private members
		private string m_FeatureTag;
		private short m_FeatureID;
		/// <summary>
		/// StepNumber is a short here but an int in CCalibrationCommandsBuffer, so copying from
		/// that type needs a cast.
		/// </summary>
		private short m_StepNumber;
		private int m_ItemTag;
		private short m_ECMType;
		private short m_OrderTag;
		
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
		public short StepNumber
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
		/// <summary>
		/// An int, like ItemTag in CItemsBuffer and CItemAttributeBuffer, so values compare without
		/// conversion.
		/// </summary>
		public int ItemTag
		{
			get
			{
				return m_ItemTag;
			}
			set
			{
				m_ItemTag = value;
			}
		}
		public short ECMType
		{
			get
			{
				return m_ECMType;
			}
			set
			{
				m_ECMType = value;
			}
		}
		public short OrderTag
		{
			get
			{
				return m_OrderTag;
			}
			set
			{
				m_OrderTag = value;
			}
		}
	}
}
