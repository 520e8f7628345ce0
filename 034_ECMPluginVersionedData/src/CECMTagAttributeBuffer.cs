/*
 * Holds an ECMTag with its FeatureNode and ItemNode as plain get/set fields.
 */
namespace ECMPlugin.VersionedData
{
	internal class CECMTagAttributeBuffer
	{
		//private members
		private long  m_ECMTag;
		private short m_FeatureNode;
		private short m_ItemNode;

		/// <summary>
		/// Signed long, unlike the unsigned ECMTag of CCalStepsBuffer.
		/// </summary>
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
		public short FeatureNode
		{
			get
			{
				return m_FeatureNode;
			}
			set
			{
				m_FeatureNode = value;
			}
		}
		public short ItemNode
		{
			get
			{
				return m_ItemNode;
			}
			set
			{
				m_ItemNode = value;
			}
		}
	}
}
