using System;
using System.Windows.Forms;

namespace Bellatec.ServiceReportSearch
{
	/// This class is an implementation of the 'IComparer' interface.
	public class ListViewColumnSorter : System.Collections.IComparer 
	{
		/// Specifies the column to be sorted
		private int ColumnToSort;
		/// Specifies the order in which to sort (i.e. 'Ascending').
		private SortOrder OrderOfSort;
		/// Case insensitive comparer object
		private System.Collections.CaseInsensitiveComparer ObjectCompare;

		/// Class constructor.  Initializes various elements
		public ListViewColumnSorter()
		{
			// Initialize the column to '0'
			ColumnToSort = 0;

			// Initialize the sort order to 'none'
			OrderOfSort = SortOrder.None;

			// Initialize the CaseInsensitiveComparer object
			ObjectCompare = new System.Collections.CaseInsensitiveComparer();
		}

		/// This method is inherited from the IComparer interface.
		/// It compares the two passed objects
		public int Compare(Object x, Object y) 
		{
			// Returns 0 for every pair while Order is None, so a sort with the default order
			// leaves the item order to the underlying sort.
			int compareResult;
			ListViewItem listviewX, listviewY;
			
			// Cast the objects to be compared to ListViewItem objects
			listviewX = (ListViewItem)x;
			listviewY = (ListViewItem)y;

			// Try to sort as if they are dates
			try
			{
				// Only x is test-parsed first; if x is a date but y is not, the second parse
				// throws and the pair falls back to text comparison.
				DateTime.Parse(listviewX.SubItems[ColumnToSort].Text);
				compareResult = ObjectCompare.Compare(DateTime.Parse(listviewX.SubItems[ColumnToSort].Text),
				                                      DateTime.Parse(listviewY.SubItems[ColumnToSort].Text));
			}
			catch
			{	// Not dates; just compare them
				// Text fallback ignores case, so "abc" and "ABC" compare equal; dates written as
				// text would sort by characters, not by time.
				compareResult = ObjectCompare.Compare(listviewX.SubItems[ColumnToSort].Text,
				                                      listviewY.SubItems[ColumnToSort].Text);
			}
			
			// Calculate correct return value based on object comparison
			if (OrderOfSort == SortOrder.Ascending)
			{	// Ascending sort is selected, return normal result of compare operation
				return compareResult;
			} 
			else if (OrderOfSort == SortOrder.Descending) 
			{	// Descending sort is selected, return negative result of compare operation
				// Negating the result flips the order; a full sort of the list is needed after
				// changing Order for it to show.
				return (-compareResult);
			} 
			else 
			{	// Return '0' to indicate they are equal
				return 0;
			}
		}

		/// Gets or sets the number of the column to which to apply the sorting operation (Defaults to '0').
		public int SortColumn
		{
			// No range check here; a column index past an item's SubItems count throws when
			// Compare runs.
			set
			{
				ColumnToSort = value;
			}
			get
			{
				return ColumnToSort;
			}
		}

		/// Gets or sets the order of sorting to apply (for example, 'Ascending' or 'Descending').
		public SortOrder Order
		{
			set
			{
				OrderOfSort = value;
			}
			get
			{
				return OrderOfSort;
			}
		}
	}
}
