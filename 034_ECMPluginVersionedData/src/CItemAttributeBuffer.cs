/*
 * Holds an item's attributes in plain fields: an int ItemTag, a short ItemID, the int PIDTag set
 * with it and free CustomString text.
 */
namespace ECMPlugin.VersionedData
{
	internal class CItemAttributeBuffer
	{
		//private members
		private int    m_ItemTag;
		private short  m_ItemID;
		private int    m_PIDTag;
		private string m_CustomString;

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
		/// <summary>
		/// Same int type as the PIDTag of the PID buffers, so values compare directly.
		/// </summary>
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
		public string CustomString
		{
			get
			{
				return m_CustomString;
			}
			set
			{
				m_CustomString = value;
			}
		}
	}
}
