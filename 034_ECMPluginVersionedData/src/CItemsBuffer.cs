/*
 * Holds two tag records: CItemsBuffer pairs an int ItemTag with a short ItemID, and
 * CPIDWithNoItemsBuffer carries a single int PIDTag. Both are plain get/set classes.
 */
namespace ECMPlugin.VersionedData
{
	internal class CItemsBuffer
	{
		//private members
		private int m_ItemTag;
		private short m_ItemID;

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
		public short ItemID
		{
			get
			{
				return m_ItemID;
			}
			set
			{
				m_ItemID = value;
			}
		}
	}

	internal class CPIDWithNoItemsBuffer
	{
		//private members
		private int m_PIDTag;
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
	}
}
