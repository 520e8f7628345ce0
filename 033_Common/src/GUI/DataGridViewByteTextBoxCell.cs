/*
 * Supplies DataGridView column and cell types for a WinForms grid. The byte column shows byte
 * lists and byte arrays as hex text and parses edited hex back to the column's value type. The
 * extended button column and cell draw a button that can be shown disabled or drawn with an image.
 * A column hands its settings to cells through its CellTemplate, and the grid copies that template
 * through Clone, so the cell's own fields must survive the copy.
 */
using System.Windows;
using System.Drawing;
using System.Windows.Forms;

namespace Common.GUI
{
     /// <summary>
     /// Every new cell in this column is created from the byte text cell template.
     /// </summary>
     public class DataGridViewByteTextBoxColumn : DataGridViewTextBoxColumn
    {
        public DataGridViewByteTextBoxColumn()
        {
            this.CellTemplate = new DataGridViewByteTextBoxCell();
        }
    }

    /// <summary>
    /// Button column whose cells can hold an image and an enabled flag.
    /// </summary>
    public class DataGridViewExtendedButtonColumn : DataGridViewButtonColumn
    {
        private Image m_Image;

        public DataGridViewExtendedButtonColumn() 
        {
            this.CellTemplate = new DataGridViewExtendedButtonCell();
        }

        public Image Image
        {
            get
            {
                return m_Image;
            }

            set
            {
                m_Image = value;
                // Setting the image replaces the whole template, so the new template starts with
                // Enabled true whatever the earlier template held.
                this.CellTemplate = new DataGridViewExtendedButtonCell(m_Image);
            }
        }
    }

    /// <summary>
    /// Paints itself only when it is disabled or has an image; otherwise it defers to the standard
    /// button cell.
    /// </summary>
    public class DataGridViewExtendedButtonCell : DataGridViewButtonCell
    {
        private bool m_Enabled;
        private Image m_Image;

        public DataGridViewExtendedButtonCell()
        {
            m_Enabled = true;
            m_Image = null;
        }

        public DataGridViewExtendedButtonCell(Image ButtonImage)
        {
            m_Enabled = true;
            m_Image = ButtonImage;
        }

        public bool Enabled
        {
            get
            {
                return m_Enabled;
            }

            set
            {
                m_Enabled = value;
            }
        }

        public Image Image
        {
            get
            {
                return m_Image;
            }

            set
            {
                m_Image = value;
            }
        }

        /// <summary>
        /// The fields added in this class are copied here by hand, so template copies made by the
        /// grid keep their enabled state and image.
        /// </summary>
        public override object Clone()
        {
            DataGridViewExtendedButtonCell DataGridViewCell = (base.Clone() as DataGridViewExtendedButtonCell);

 
            if (DataGridViewCell != null)
            {
                DataGridViewCell.Enabled = this.Enabled;
                DataGridViewCell.m_Image = m_Image;
            }

            return DataGridViewCell;
        }

        protected override void Paint(System.Drawing.Graphics graphics, 
            System.Drawing.Rectangle clipBounds, 
            System.Drawing.Rectangle cellBounds, 
            int rowIndex, 
            DataGridViewElementStates elementState, 
            object value, object formattedValue, string errorText, 
            DataGridViewCellStyle cellStyle, 
            DataGridViewAdvancedBorderStyle advancedBorderStyle, 
            DataGridViewPaintParts paintParts)
        {
            // The custom path draws every part itself: background, border, the button face and
            // then the text.
            if (!m_Enabled || m_Image != null)
            {
                if ((paintParts & DataGridViewPaintParts.Background) == DataGridViewPaintParts.Background)
                {
                    // The brush is disposed right after the fill because a GDI+ brush holds an
                    // unmanaged resource.
                    SolidBrush Brush = new SolidBrush(cellStyle.BackColor);

                    graphics.FillRectangle(Brush, cellBounds);

                    Brush.Dispose();
                }

                if ((paintParts & DataGridViewPaintParts.Border) == DataGridViewPaintParts.Border)
                {
                    PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle);
                }

                // The button is drawn inside the cell rectangle after it is inset by the border
                // widths, so it does not cover the painted border.
                Rectangle ButtonArea = cellBounds;
                Rectangle BorderWidths = this.BorderWidths(advancedBorderStyle);

                ButtonArea.X += BorderWidths.X;

                ButtonArea.Y += BorderWidths.Y;

                ButtonArea.Height -= BorderWidths.Height;

                ButtonArea.Width -= BorderWidths.Width;

                Color TextColor;

                System.Windows.Forms.VisualStyles.PushButtonState TextState;

                // A disabled cell uses gray text and the disabled button state; this is the only
                // visual sign that the flag is off.
                if (m_Enabled)
                {
                    TextColor = SystemColors.ControlText;

                    TextState = System.Windows.Forms.VisualStyles.PushButtonState.Normal;
                }
                else
                {
                    TextColor = SystemColors.GrayText;

                    TextState = System.Windows.Forms.VisualStyles.PushButtonState.Disabled;
                }

                if (m_Image != null)
                {
                    // The image bounds equal the button area, so the image is drawn across the
                    // whole button face.
                    Rectangle BoundingBox = new Rectangle(ButtonArea.X, 
                                                          ButtonArea.Y, 
                                                          ButtonArea.Width,
                                                          ButtonArea.Height);

                    ButtonRenderer.DrawButton(graphics, ButtonArea, m_Image, BoundingBox, false, TextState);                 
                }
                else
                {
                    ButtonRenderer.DrawButton(graphics, ButtonArea, TextState);
                }

                // Text is drawn over the button with the grid font, and only when the formatted
                // value is a string.
                if (formattedValue is string)
                {
                    TextRenderer.DrawText(graphics, 
                                          (string)formattedValue, 
                                           DataGridView.Font, 
                                           ButtonArea, 
                                           TextColor);
                }
            }
            else
            {
                // An enabled cell without an image is painted as an ordinary button cell.
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, 
                    elementState, value, formattedValue, errorText, 
                    cellStyle, advancedBorderStyle, paintParts);
            }
        }
    }

    /// <summary>
    /// A text cell for byte values shown as hex: edited text is checked as hex and stored in upper
    /// case without separators; byte lists and arrays are shown as hex.
    /// </summary>
    public class DataGridViewByteTextBoxCell : DataGridViewTextBoxCell
    {
        protected override object GetFormattedValue(object value, int rowIndex, ref DataGridViewCellStyle cellStyle,
            System.ComponentModel.TypeConverter valueTypeConverter, System.ComponentModel.TypeConverter formattedValueTypeConverter,
            DataGridViewDataErrorContexts context)
        {
            // Arrays are turned into a list first so that a single hex conversion handles both
            // types.
            if (value is byte[])
            {
                value = new System.Collections.Generic.List<byte>((byte[])value);
            }

            if (value is System.Collections.Generic.List<byte>)
            {
                return UnversionedData.Functions.HelperFunctions.ByteListToHexString((System.Collections.Generic.List<byte>)value);
            }

            // Values that are neither a byte array nor a byte list fall back to the standard text
            // formatting.
            return base.GetFormattedValue(value, rowIndex, ref cellStyle, valueTypeConverter, formattedValueTypeConverter, context);
        }

        public override object ParseFormattedValue(object formattedValue, DataGridViewCellStyle cellStyle,
            System.ComponentModel.TypeConverter formattedValueTypeConverter, System.ComponentModel.TypeConverter valueTypeConverter)
        {
            // The edited text is always decoded to bytes first, and then returned in the form that
            // matches the column's ValueType.
            System.Collections.Generic.List<byte> Bytes = UnversionedData.Functions.HelperFunctions.HexStringToByteList(formattedValue as string);

            if (ValueType == typeof(byte[]))
            {
                return Bytes.ToArray();
            }

            if (ValueType == typeof(System.Collections.Generic.List<byte>))
            {
                return Bytes;
            }

            // For any other value type the bytes are encoded back into hex text, which normalizes
            // the text the user typed.
            return UnversionedData.Functions.HelperFunctions.ByteListToHexString(Bytes);
        }
    }
}
