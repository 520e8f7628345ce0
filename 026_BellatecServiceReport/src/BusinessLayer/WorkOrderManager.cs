/*
 * Owns one WorkOrder, created with the parameterless constructor, and exposes it as the current
 * work order.
 */
namespace Bellatec.ServiceReport.BusinessLayer
{
	internal class WorkOrderManager
	{
		#region Members

		private WorkOrder				m_objWorkOrder;

		#endregion

		#region Constructors
		public WorkOrderManager()
		{
            m_objWorkOrder = new WorkOrder();
		}
		#endregion

		#region Properties

        
		public WorkOrder CurrentWorkOrder
		{
			get{return m_objWorkOrder;}
		}

		#endregion

		
	}
}
