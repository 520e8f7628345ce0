/*
 * Shows a DataGrid text column whose cell colours follow the first field of each row and swaps in
 * an owner-drawn NoKeyUpCombo for editing. Edit records the row and CurrencyManager, lays the
 * combo over the base text box and focuses it. Committing a selection sets the editing flag and
 * tells the grid that editing started, while each index change reports the row and text through
 * the ComboValueChanged delegate and recolours the combo. Leave or Commit then writes the combo
 * text back to the recorded row, but only while the editing flag is set, and clear it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using System.Drawing;

namespace TechnicalAnalysis
{
    public class DataGridComboBoxColumn : DataGridTextBoxColumn
    {
        /// <summary>
        /// Public so callers can fill Items; items are cast to string when drawn and coloured, so
        /// non-string items make those handlers throw and exit through their catch blocks.
        /// </summary>
        public NoKeyUpCombo ColumnComboBox;
        /// <summary>
        /// Row and source saved by Edit and reused by the combo's event handlers, which receive no
        /// row of their own.
        /// </summary>
        private int intRowNum = 0;
        /// <summary>
        /// Set only when the user commits a selection; it decides whether Leave or Commit writes a
        /// value back.
        /// </summary>
        private bool blnIsEditing = false;
        /// <summary>
        /// Callback given to the constructor, called with the edited row number and the combo text
        /// on every index change.
        /// </summary>
        private ComboValueChanged cvcValueChange = null;
        private CurrencyManager cmSource = null;
        //---Declarations for color values-----
        private SolidBrush trueBrush = Brushes.White as SolidBrush;
        private SolidBrush falseBrush = Brushes.Yellow as SolidBrush;
        private SolidBrush foreBrush = Brushes.Red as SolidBrush;
        private SolidBrush brshBlack;
        /// <summary>
        /// Setting any of the three colour properties replaces the brush and repaints the column.
        /// </summary>
        public Color FalseColor
        {
            get
            {
                return falseBrush.Color;
            }
            set
            {
                falseBrush = new SolidBrush(value);
                this.Invalidate();
            }
        }

        public Color ForeColor
        {
            get
            {
                return foreBrush.Color;
            }
            set
            {
                foreBrush = new SolidBrush(value);
                this.Invalidate();
            }
        }

        public Color TrueColor
        {
            get
            {
                return trueBrush.Color;
            }
            set
            {
                trueBrush = new SolidBrush(value);
                this.Invalidate();
            }
        }
        //-----------Constructor: adds event handling functions------------
        public DataGridComboBoxColumn(ComboValueChanged valueChanging)
        {
            this.cvcValueChange = valueChanging;

            ColumnComboBox = new NoKeyUpCombo();//Instantiate the combo box

            ColumnComboBox.Leave += new EventHandler(LeaveComboBox);

            ColumnComboBox.SelectedIndexChanged += new EventHandler(ComboIndexChanged);

            ColumnComboBox.SelectionChangeCommitted += new EventHandler(ComboStartEditing);

            // Owner drawing sends every item through OnDrawItem, which fills it with the colour
            // named by its text.
            ColumnComboBox.DrawMode = DrawMode.OwnerDrawFixed;

            ColumnComboBox.DrawItem += new DrawItemEventHandler(OnDrawItem);

            ColumnComboBox.DropDown += new EventHandler(OnDropDown);
        }

        protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
        {
            DataRowView dr = source.List[rowNum] as DataRowView;

            // Colours come from the row's first column, whatever column this object is bound to,
            // while base.Paint still draws this column's own value.
            Object alarmStatus = dr.Row[0];

            SolidBrush sdbBack = new SolidBrush(Color.Black);

            string strCell = System.Convert.ToString(alarmStatus);
            // For example a first field of "Monitor" paints a yellow background with blue text;
            // "Blank" paints white text on white, and any unlisted value gives black on white.
            switch (strCell)
            {
                case "Action":
                    {
                        sdbBack.Color = Color.Red;
                        foreBrush = Brushes.White;
                        // Storing the new brush in the field means TrueColor afterwards returns
                        // the colour of the most recently painted row.
                        trueBrush = sdbBack;
                        break;
                    }
                case "Monitor":
                    {
                        sdbBack.Color = Color.Yellow;
                        foreBrush = Brushes.Blue;
                        trueBrush = sdbBack;
                        break;
                    }
                case "Normal":
                    {
                        sdbBack.Color = Color.Green;
                        foreBrush = Brushes.White;
                        trueBrush = sdbBack;
                        break;
                    }
                case "Resolved":
                    {
                        sdbBack.Color = Color.White;
                        foreBrush = Brushes.Black;
                        trueBrush = sdbBack;
                        break;
                    }
                case "Blank":
                    {
                        sdbBack.Color = Color.White;
                        foreBrush = Brushes.White;
                        trueBrush = sdbBack;
                        break;
                    }
                default:
                    {
                        sdbBack.Color = Color.White;
                        foreBrush = Brushes.Black;
                        trueBrush = sdbBack;
                        break;
                    }
            }
            // The incoming backBrush and foreBrush are ignored in favour of the brushes chosen
            // above.
            base.Paint(g, bounds, source, rowNum, trueBrush, foreBrush, alignToRight);
        }

        private void OnDrawItem(Object sender, DrawItemEventArgs e)
        {
            try
            {
                brshBlack = new SolidBrush(Color.Black);
                //---Check index to prevent errors
                if (e.Index == -1)
                {
                    return;
                }

                Graphics g = e.Graphics;

                Color drawColor = GetColorFromString((string)ColumnComboBox.Items[e.Index]);

                SolidBrush sdbBack = new SolidBrush(drawColor);

                g.FillRectangle(sdbBack, e.Bounds);

                // Item text is always drawn in black over its status colour.
                g.DrawString((string)ColumnComboBox.Items[e.Index], e.Font, brshBlack, e.Bounds);

                ColumnComboBox.SelectionStart = 0;

                ColumnComboBox.SelectionLength = 0;
            }
            catch (Exception)
            {
            }
        }

        private void ComboStartEditing(object sender, EventArgs e)
        {
            try
            {
                this.blnIsEditing = true;
            }
            catch (Exception)
            { }
            // Runs outside the try so the grid is always told this column is being edited after a
            // committed selection.
            base.ColumnStartedEditing((Control)sender);
        }

        private void OnDropDown(object sender, EventArgs e)
        {
            try
            {
                ColumnComboBox.BackColor = GetColorFromString((string)ColumnComboBox.SelectedItem);
                // Foreground equal to background keeps the edit area a solid block of the selected
                // status colour.
                ColumnComboBox.ForeColor = ColumnComboBox.BackColor;
                ColumnComboBox.SelectionStart = 0;
                ColumnComboBox.SelectionLength = 0;
            }
            catch (Exception)
            { }
        }

        private void ComboIndexChanged(Object sender, EventArgs e)
        {
            try
            {
                // intRowNum is the row stored by the latest Edit; if the delegate is null or any
                // step throws, the catch skips the recolouring below.
                cvcValueChange(intRowNum, ColumnComboBox.Text);
                ColumnComboBox.BackColor = GetColorFromString((string)ColumnComboBox.SelectedItem);
                ColumnComboBox.ForeColor = ColumnComboBox.BackColor;
                ColumnComboBox.SelectionStart = 0;
                ColumnComboBox.SelectionLength = 0;
                ((NoKeyUpCombo)sender).SendToBack();
            }
            catch (Exception)
            {
                //Do not log exception for Out of Index
            }
        }

        /// <summary>
        /// Matches exact strings against the TACommon constants; null or any unmatched text falls
        /// through to white, which is also the colour for the resolved value.
        /// </summary>
        public Color GetColorFromString(string strColorName)
        {
            Color draw = Color.White;
            if (strColorName == TACommon.strAction)
            {
                draw = Color.Red;
            }
            else if (strColorName == TACommon.strMonitor)
            {
                draw = Color.Yellow;
            }
            else if (strColorName == TACommon.strNormal)
            {
                draw = Color.Green;
            }
            else if (strColorName == TACommon.strResolved)
            {
                draw = Color.White;
            }
            return draw;
        }

        private void LeaveComboBox(object sender, EventArgs e)
        {
            try
            {
                if (this.blnIsEditing)
                {
                    // Writes back only after a committed selection, so opening the list and
                    // leaving without choosing leaves the row unchanged.
                    this.SetColumnValueAtRow(cmSource, intRowNum, ColumnComboBox.Text);
                    this.blnIsEditing = false;
                    this.Invalidate();
                }
                // Hidden on every leave, edited or not, so the grid's normal painting shows again.
                ColumnComboBox.Hide();
            }
            catch (Exception)
            {
            }
        }

        protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
        {
            // The base call first places its TextBox over the cell, and the combo copies that
            // parent, location and width.
            base.Edit(source, rowNum, bounds, readOnly, instantText, cellIsVisible);

            try
            {
                intRowNum = rowNum;
                cmSource = source;

                ColumnComboBox.Parent = base.TextBox.Parent;
                ColumnComboBox.Location = base.TextBox.Location;
                // Keeps the combo's own height, since a combo box sets its height from its font.
                ColumnComboBox.Size = new Size(base.TextBox.Size.Width, ColumnComboBox.Size.Height);
                ColumnComboBox.DrawMode = DrawMode.OwnerDrawFixed;

                // The text box is hidden so only the combo takes input for this cell.
                base.TextBox.Visible = false;
                ColumnComboBox.Visible = true;
                ColumnComboBox.BringToFront();
                ColumnComboBox.Focus();


            }
            catch (Exception)
            { }
        }


        protected override bool Commit(CurrencyManager dataSource, int rowNum)
        {
            if (this.blnIsEditing)
            {
                this.blnIsEditing = false;
                // The flag is cleared first so a later Leave does not write the same value again.
                this.SetColumnValueAtRow(dataSource, rowNum, ColumnComboBox.Text);

            }
            // Always reports success, also when nothing was written.
            return true;
        }
    }
}
