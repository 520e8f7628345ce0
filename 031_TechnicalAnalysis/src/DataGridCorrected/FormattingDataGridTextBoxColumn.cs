using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Reflection;
using System.Globalization;

namespace DataGridCorrected
{
    /// <summary> A DataGridTextBoxColumn that can reformat its content. </summary>
    /// <remarks>
    /// The column handles any value type at runtime, with any format
    /// that has any explicit formatting provider. Handling types known
    /// only at runtime adds some runtime cost, as the code uses
    /// reflection to find an appropriate Parse(). Handling any explicit
    /// format provider adds no additional runtime cost, since the format
    /// provider used by Commit() can simply be passed to Parse().
    /// </remarks>
    public class FormattingDataGridTextBoxColumn : DataGridTextBoxColumn
    {
        /// <summary> The Parse(string, NumberStyles, IFormatProvider) method,
        /// if any, associated with the column type at runtime. It may be null.
        /// </summary>
        /// <remarks>
        /// This is unfortunately a System.Reflection.MethodInfo rather than a
        /// System.Reflection.ConstructorInfo because System.Byte.Parse() and
        /// its relatives are static in the .Net framework.
        /// </remarks>
        private MethodInfo localParseMethod;

        /// <summary> Construct an unconfigured instance. </summary>
        public FormattingDataGridTextBoxColumn() : base() { }

        /// <summary> Construct an instance. </summary>
        public FormattingDataGridTextBoxColumn(PropertyDescriptor prop, string format, bool isDefault) : base(prop, format, isDefault) { }

        /// <summary> Identify the target property and its type. </summary>
        /// <remarks>Irregularly, the setter is the more interesting method here.</remarks>
        public override PropertyDescriptor PropertyDescriptor 
        { 
            // Resetting localParseMethod first stops the previous column type's Parse from being
            // used after the property changes. Only types with a static Parse(string,
            // NumberStyles, IFormatProvider), such as Decimal, get one. String has none, so its
            // text commits unchanged.
            set 
            {
                base.PropertyDescriptor = value;
                localParseMethod = null;

                if (PropertyDescriptor != null)
                {
                    Type targetType = PropertyDescriptor.PropertyType;
                    if (targetType != null)
                    {
                        localParseMethod = targetType.GetMethod("Parse",
                                new Type[3]{typeof(string), typeof(NumberStyles), typeof(IFormatProvider)});
                    }
                }
            } 
        }

        /// <summary>
        /// Commits any edits made to a data source using the specified format and converting the column’s string values to the proper underlying type. 
        /// </summary> 
        /// <param name="dataSource">The System.Windows.Forms.CurrencyManager object that supplies data to the column.</param> 
        /// <param name="rowNum">The row being edited in the data source.</param> 
        protected override bool Commit(CurrencyManager dataSource, int rowNum)
        {
            if (localParseMethod != null)
            {	// Some kind of numeric target.
                try
                {	// Parse() before committing the result.
                    object result = TextBox.Text;
                    // The NullText placeholder is committed as is rather than parsed.
                    if (!NullText.Equals(result))
                    {
                        // NumberStyles.Any accepts signs, separators and currency symbols. With a
                        // US format provider, "$1,234.50" parses to 1234.50 and the box is
                        // rewritten as "1234.50". The text is rewritten with FormatInfo, so the
                        // base Commit reparses it with the same provider.
                        result = localParseMethod.Invoke(null, new object[3]{result, NumberStyles.Any, FormatInfo});
                        TextBox.Text = Convert.ToString(result, FormatInfo);
                    }
                }
                catch (Exception)
                {	// Leave the text as entered when it does not parse.
                }
            }
		    // This runs even after a parse failure, so the base column's own conversion decides
		    // whether the edit is accepted.
		    return base.Commit(dataSource, rowNum);
	    }
    }
}
