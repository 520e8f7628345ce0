using System;
using System.Windows.Forms;

namespace Bellatec.ServiceReport.Utility
{
    /// <summary>
    /// Helper class used by the Validation framework to assist with various validation and formatting operations.
    /// </summary>
    public class ValidationHelper
    {
        /// <summary>
        /// Only the first character of each culture symbol is kept, read once per process; a
        /// culture change after startup is not seen.
        /// </summary>
        private static char decimalSeparator;
        private static char negativeSign;
        private static char groupSeparator;

        static ValidationHelper()
        {
            decimalSeparator = Application.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToCharArray()[0];
            negativeSign = Application.CurrentCulture.NumberFormat.NegativeSign.ToCharArray()[0];
            // The group separator comes from the currency format, while decimal and sign come from
            // the number format.
            groupSeparator = Application.CurrentCulture.NumberFormat.CurrencyGroupSeparator.ToCharArray()[0];

        }

        /// <summary>
        /// Letters, numbers, backspace and extended characters (192-255) only allowed.
        /// Any other keypress is rejected.
        /// </summary>
        /// <param name="currentText">The value of the control from which this call is made.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.KeyPressEventArgs"/> instance containing the event data.</param>
        public static void ValidateAlphaNumericKeyPress(ref string currentText, ref KeyPressEventArgs e)
        {
            // Check to ensure it is a valid keypress; reject the keypress if it is not
            if ((e.KeyChar >= '0' && e.KeyChar <= '9') || // Numbers; OK 
                (e.KeyChar >= 'A' && e.KeyChar <= 'Z') || // Uppercase letters; OK 
                (e.KeyChar >= 'a' && e.KeyChar <= 'z') || // Lowercase letters; OK 
                (e.KeyChar == '\b') || // Backspace key; OK 
                (e.KeyChar >= (Char)(192) && e.KeyChar <= (Char)(255) ) ) // Extended ASCII characters
            {
                return;
            }

            // If any of the ifs above are true, it's a valid keypress
            // If none of the ifs above are true, then the input will be rejected
            e.Handled = true;
        }

        /// <summary>
        /// Numbers, backspace, negative signs and a single decimal point only allowed.
        /// The regional settings decimal point and negative sign are used before checking the keypress.
        /// Ex. In French culture '.' and ',' are not valid text box inputs.
        /// </summary>
        /// <param name="currentText">The value of the control from which this call is made.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.KeyPressEventArgs"/> instance containing the event data.</param>
        /// <param name="allowNegative">if set to <c>true</c> negative numbers are allowed.</param>
        /// <param name="allowDecimal">if set to <c>true</c> decimal points are allowed.</param>
        public static void ValidateNumericKeyPress(ref string currentText, ref KeyPressEventArgs e, bool allowNegative, bool allowDecimal)
        {
            if (e.KeyChar >= '0' && e.KeyChar <= '9')
            {
                return;
            }
            else if (e.KeyChar == '\b')
            {
                return;
            }
            else if (allowNegative && (e.KeyChar == negativeSign))
            {
                return;
            }
            else if (allowDecimal && e.KeyChar == decimalSeparator)
            {
                // Rejects a second decimal separator; currentText is the text before this key is
                // applied.
                int indexOfDecimal = currentText.IndexOf(decimalSeparator);
                
                if (indexOfDecimal < 0)
                {
                    return;
                }
                else
                {
                    e.Handled = true;
                }
            }
            else
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Numbers and decimal point only allowed.
        /// Regional settings point is used before checking the keypress.
        /// Ex. In French culture '.' and ',' are not valid text box inputs.
        /// </summary>
        /// <param name="currentText">The value of the control from which this call is made.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.KeyPressEventArgs"/> instance containing the event data.</param>
        /// <param name="allowNegative">if set to <c>true</c> negative numbers are allowed.</param>
        public static void ValidateNumericKeyPress(ref string currentText, ref KeyPressEventArgs e, bool allowNegative)
        {
            ValidateNumericKeyPress (ref currentText, ref e, allowNegative, true);
        }

        /// <summary>
        /// Determines whether the specified text is numeric in the current culture.
        /// </summary>
        /// <param name="numericString">The text input.</param>
        public static bool IsNumeric(string numericString)
        {
            bool result = true;
            char[] alphaSentence = numericString.ToCharArray();
            if (alphaSentence.Length != 0)
            {
                for (int j = 0; j < alphaSentence.Length; j++)
                {
                    if ( (!Char.IsNumber(alphaSentence[j])) && 
                        alphaSentence[j] != decimalSeparator &&
                        alphaSentence[j] != negativeSign && 
                        alphaSentence[j] != groupSeparator)
                    {
                        result = false;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Determines whether the specified text is numeric integer in the current culture.
        /// </summary>
        /// <param name="numericString">The text input.</param>
        public static bool IsInteger(string numericString)
        {
            bool result = true;
            char[] alphaSentence = numericString.ToCharArray();
            if (alphaSentence.Length != 0)
            {
                for (int j = 0; j < alphaSentence.Length; j++)
                {
                    if ((!Char.IsNumber(alphaSentence[j])) &&
                        alphaSentence[j] != negativeSign &&
                        alphaSentence[j] != groupSeparator)
                    {
                        result = false;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Determines if the passed in text might represent currency.
        /// Valid currency is considered a max of 15 characters left of the decimal seperator
        /// and a max of 4 digits right of the seperator.
        /// </summary>
        /// <param name="currencyString">The currency string.</param>
        public static bool IsCurrency(string currencyString)
        {
            if (!IsNumeric(currencyString))
            {
                return false;
            }

            int leftOfDecimalDigitCount;
            int rightOfDecimalDigitCount;

            // Group separators and the sign count toward the left-side limit, so "1,000" uses 5 of
            // the 15. Example: "123.4567" gives 3 left and 4 right and passes; "1.23456" fails
            // with 5 right.
            int indexOfDecimal = currencyString.IndexOf(decimalSeparator);
            
            if (indexOfDecimal == -1)
            {
                leftOfDecimalDigitCount = currencyString.Length;
                rightOfDecimalDigitCount = 0;
            }
            else
            {
                leftOfDecimalDigitCount = indexOfDecimal;
                rightOfDecimalDigitCount = currencyString.Length - indexOfDecimal - 1;
            }

            if (leftOfDecimalDigitCount > 15 || rightOfDecimalDigitCount > 4)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Determines whether the specified text is alpha numeric.
        /// </summary>
        /// <param name="text">The text input.</param>
        public static bool IsAlphaNumeric(string text)
        {
            foreach(char c in text)
            {
                if ((c >= 'A' && c <= 'Z') ||
                    (c >= 'a' && c <= 'z') ||
                    (c >= '0' && c <= '9') ||
                    (c >= (Char)(192) && c <= (Char)(255)))
                {
                    continue;
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// A single digit is zero-padded, e.g. " 7 " becomes "07". Anything else is upper-cased and
        /// must be a valid two-character code; otherwise the preference default or "" is returned.
        /// </summary>
        public static string MakeValidSegmentName(string segmentName, bool useDefaultOnError)
        {
            //Trim whitespace
            segmentName = segmentName.Trim();

            //If the name is 1 char and is a number then pad it and return
            if ((segmentName.Length == 1) && Char.IsNumber(segmentName[0]))
            {
                return segmentName.PadLeft(2, '0');
            }

            //Otherwise upper case and check for validity
            segmentName = segmentName.ToUpper();
            if (IsSegmentNameValid(segmentName))
            {
                return segmentName;
            }
            else if (useDefaultOnError)
            {
                //Return Default segment number
                Preferences theReportPreferences = Preferences.Instance;
                return theReportPreferences.DefaultSegmentNumber;
            }
            else
            {
                return string.Empty;
            }
        }

        public static string MakeValidSegmentName(string segmentName)
        {
            return MakeValidSegmentName(segmentName, false);
        }


        /// <summary>
        /// Same rules as MakeValidSegmentName, but the fallback is always "01" rather than a
        /// preference value.
        /// </summary>
        public static string MakeValidOperationName(string operationName, bool useDefaultOnError)
        {
            //Trim whitespace
            operationName = operationName.Trim();

            //If the name is 1 char and is a number then pad it and return
            if ((operationName.Length == 1) && Char.IsNumber(operationName[0]))
            {
                return operationName.PadLeft(2, '0');
            }

            //Otherwise upper case and check for validity
            operationName = operationName.ToUpper();
            if (IsOperationNameValid(operationName))
            {
                return operationName;
            }
            else if (useDefaultOnError)
            {
                //Return Default operation number
                return "01";
            }
            else
            {
                return string.Empty;
            }
        }

        public static string MakeValidOperationName(string segmentName)
        {
            return MakeValidOperationName(segmentName, false);
        }

        /// <summary>
        /// Char.IsNumber and Char.IsUpper accept more than ASCII 0-9 and A-Z, so accented capitals
        /// and other Unicode digits also pass.
        /// </summary>
        public static bool IsSegmentNameValid(string name)
        {
            //We only accept segment names defined as:
            //
            // first char: 0-9 A-Z
            // second char: 0-9 A-Z
            // letters must be upper case

            //Check that we have a two char string
            if (name.Length != 2)
            {
                return false;
            }

            //Check the first character
            if( (!Char.IsNumber(name[0])) && (!Char.IsUpper(name[0])) )
            {
                return false;
            }

            //Check the second character
            if ((!Char.IsNumber(name[1])) && (!Char.IsUpper(name[1])))
            {
                return false;
            }

            //If we reach here the name is valid
            return true;
        }

        public static bool IsOperationNameValid(string name)
        {
            //Operation names follow the same rules as Segments
            return IsSegmentNameValid(name);
        }

    }



}
