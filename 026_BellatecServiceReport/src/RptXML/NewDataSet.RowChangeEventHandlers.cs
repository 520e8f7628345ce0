/*
 * Declares the handler signatures for row-change events on five of the NewDataSet tables. Each one
 * takes the sender and that table's own row-change event object, so subscribers are typed to one
 * table.
 */
namespace Bellatec.ServiceReport.RptXML
{
	public partial class NewDataSet
	{
		public delegate void SEGMENTRowChangeEventHandler(object sender, SEGMENTRowChangeEvent e);

		public delegate void SEGMENTSRowChangeEventHandler(object sender, SEGMENTSRowChangeEvent e);

		public delegate void SERVICETOOLINFORowChangeEventHandler(object sender, SERVICETOOLINFORowChangeEvent e);

		public delegate void STWSERVICEREPORTRowChangeEventHandler(object sender, STWSERVICEREPORTRowChangeEvent e);

		public delegate void WORKORDERCLOSINGRowChangeEventHandler(object sender, WORKORDERCLOSINGRowChangeEvent e);
	}
}
