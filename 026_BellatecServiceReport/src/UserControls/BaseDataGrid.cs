/*
 * A DataGrid that narrows keyboard and mouse handling: Shift with arrow or page keys is swallowed,
 * only Tab and Shift+Tab pass on an empty bound view, and one specially named grid limits a single
 * column to Tab navigation. Left-button drags are dropped, and row-header clicks keep one row
 * selected by remembering and unselecting the row selected before.
 */
using System;
using System.Data;
using System.Windows.Forms;

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Summary description for BaseDataGrid.
	/// </summary>
	public class BaseDataGrid : DataGrid
	{
		protected override bool ProcessCmdKey(ref Message msg, Keys keyData) 
		{

			// Returning true marks these keys handled, which stops Shift-based keyboard range
			// selection.
			if ( keyData == (Keys.Down | Keys.Shift) ||
				keyData == (Keys.Up | Keys.Shift) ||
				keyData == (Keys.PageDown | Keys.Shift) ||
				keyData == (Keys.PageUp | Keys.Shift))
				return true;
            
            if (this.DataSource != null)
            {
                CurrencyManager cm = (CurrencyManager)(this.BindingContext[DataSource, DataMember]);
                // The bound list is cast to DataView so its row count can be checked below.
                DataView dv = (DataView)cm.List;

                DataGridCell cellToSelect = this.CurrentCell; 
                // For the grid named "dgvPartCausingFailure", while the current cell is in column
                // 9 only Tab and Shift+Tab reach the base grid; every other key is consumed.
                if (this.Name == "dgvPartCausingFailure" && cellToSelect.ColumnNumber == 9)
                {
                    if (keyData == Keys.Tab || keyData == (Keys.Tab | Keys.Shift))
                        return base.ProcessCmdKey(ref msg, keyData);
                    return true;
                }
                else
                {
                    // On an empty view every other key is consumed, while Tab and Shift+Tab still
                    // pass so focus can leave the grid.
                    if (dv.Count <= 0 && keyData != Keys.Tab && keyData != (Keys.Tab | Keys.Shift))
                        return true;
                }
            }

            return base.ProcessCmdKey(ref msg, keyData);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // Left-button moves never reach the base grid, so dragging cannot extend a selection.
            if (e.Button == MouseButtons.Left)
            {
                return;
            }
            base.OnMouseMove(e);
        }

        /// <summary>
        /// Row index selected by the last row-header click, or -1 when none is remembered.
        /// </summary>
        int oldSelectedRow = -1;

        protected override void OnMouseDown(MouseEventArgs e)
        {
            HitTestInfo hti = HitTest(new System.Drawing.Point(e.X, e.Y));
            if (hti.Type == HitTestType.Cell)
            {
                if (oldSelectedRow > -1)
                {
                    UnSelect(oldSelectedRow);
                }
                oldSelectedRow = -1;
                base.OnMouseDown(e);
            }
            else if (hti.Type == HitTestType.RowHeader)
            {
                if (oldSelectedRow > -1)
                {
                    UnSelect(oldSelectedRow);
                }

                // With Shift held only the current cell moves, skipping the base range selection,
                // and the single clicked row is then selected.
                if ((ModifierKeys & Keys.Shift) == 0)
                {
                    base.OnMouseDown(e);
                }
                else
                {
                    CurrentCell = new DataGridCell(hti.Row, hti.Column);
                }
                Select(hti.Row);
                oldSelectedRow = hti.Row;
            }
            else
            {
                base.OnMouseDown(e);
            }
        }
	}
}
