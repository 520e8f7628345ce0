// Stand-in for OpenNetCF.Samples.DataGridEvenOddHandler, the Compact Framework sample that paints
// a DataGrid's odd rows in another colour; the desktop DataGrid does this itself.
using System.Drawing;
using System.Windows.Forms;

namespace OpenNetCF.Samples
{
    public class DataGridEvenOddHandler
    {
        public DataGridEvenOddHandler(DataGrid grid)
        {
            grid.AlternatingBackColor = Color.LightGray;
        }
    }
}
