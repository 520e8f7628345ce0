/*
 * Evaluates an infix text expression to a double with an operator-precedence stack, and treats
 * comparison results as 1 or 0. CalculateExpression strips spaces, splits the text into operands
 * and operators by trying the longest operator first, and wraps the whole input in an implicit
 * pair of parentheses. Each operand goes through UpdateOperand, which folds a waiting sign into
 * it. Each operator goes through UpdateOperator, which reduces the stack with DoOperation and
 * PerformCalculation before pushing. ContainsOperator and ContainsAssignment scan text with the
 * same operator table without evaluating it.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace UnversionedData.Parser
{
    public class ExpressionParser
    {
        /// <summary>
        /// Keeps operators and operands in one list in push order, with a count of each kind kept
        /// beside it. The typed peek and pop methods search down from the top for the nearest entry
        /// of their kind and skip the other kind. Peek, Pop and PeekType look only at exact
        /// positions.
        /// </summary>
        private class ExpressionStack
        {
            public enum ExpressionType
            {
                Operator = 1,
                Operand,
                None
            }
            /// <summary>
            /// Wraps a double so it can sit in the object-typed slot of a stack entry.
            /// </summary>
            private class OperandContainer<T>
            {
                private T m_Value = default(T);
                public OperandContainer(T Value)
                {
                    m_Value = Value;
                }
                public T Value
                {
                    get
                    {
                        return m_Value;
                    }
                    set
                    {
                        m_Value = value;
                    }
                }
            }
            /// <summary>
            /// Index Count-1 is the top of the stack.
            /// </summary>
            private List<KeyValuePair<ExpressionType, object>> m_Stack = new List<KeyValuePair<ExpressionType, object>>();
            /// <summary>
            /// Both counts change only through the push and pop methods below, so they always match
            /// the number of entries of each kind in m_Stack.
            /// </summary>
            private int m_OperandCount = 0;
            private int m_OperationCount = 0;
            public void PushOperator(string Operator)
            {
                m_OperationCount++;
                m_Stack.Add(new KeyValuePair<ExpressionType, object>(ExpressionType.Operator, Operator));
            }
            public void PushOperand(double Operand)
            {
                m_OperandCount++;
                m_Stack.Add(new KeyValuePair<ExpressionType, object>(ExpressionType.Operand, new OperandContainer<double>(Operand)));
            }
            /// <summary>
            /// Returns the nearest operator even when operands lie above it; for entries "(", 2,
            /// "+", 3 it returns "+". An empty stack or one holding only operands throws
            /// ArgumentOutOfRangeException.
            /// </summary>
            public string PeekOperation()
            {
                string Operator = null;
                for (int i = m_Stack.Count - 1; i >= 0; i--)
                {
                    KeyValuePair<ExpressionType, object> CurStack = m_Stack[i];
                    if (CurStack.Key == ExpressionType.Operator)
                    {
                        Operator = (string)m_Stack[i].Value;
                        break;
                    }
                }
                if (Operator == null)
                    throw (new ArgumentOutOfRangeException("Stack did not have any operations contained in it when PeekOperation was called."));
                return Operator;
            }
            public double PeekOperand()
            {
                double? Operand = null;
                for (int i = m_Stack.Count - 1; i >= 0; i--)
                {
                    KeyValuePair<ExpressionType, object> CurStack = m_Stack[i];
                    if (CurStack.Key == ExpressionType.Operand)
                    {
                        Operand = (double)((OperandContainer<double>)m_Stack[i].Value).Value;
                        break;
                    }
                }
                if (Operand == null)
                    throw (new ArgumentOutOfRangeException("Stack did not have any operands contained in it when PeekOperand was called."));
                return Operand.Value;
            }
            /// <summary>
            /// Removes the nearest operator wherever it sits, so entries above it keep their order.
            /// UpdateOperator relies on this to drop a "(" that has a finished operand on top of
            /// it.
            /// </summary>
            public string PopOperation()
            {
                string Operator = null;
                for (int i = m_Stack.Count - 1; i >= 0; i--)
                {
                    KeyValuePair<ExpressionType, object> CurStack = m_Stack[i];
                    if (CurStack.Key == ExpressionType.Operator)
                    {
                        Operator = (string)m_Stack[i].Value;
                        m_OperationCount--;
                        m_Stack.RemoveAt(i);
                        break;
                    }
                }
                if (Operator == null)
                    throw (new ArgumentOutOfRangeException("Stack did not have any operations contained in it when PopOperation was called."));
                return Operator;
            }
            public double PopOperand()
            {
                double? Operand = null;
                for (int i = m_Stack.Count - 1; i >= 0; i--)
                {
                    KeyValuePair<ExpressionType, object> CurStack = m_Stack[i];
                    if (CurStack.Key == ExpressionType.Operand)
                    {
                        Operand = (double)((OperandContainer<double>)m_Stack[i].Value).Value;
                        m_OperandCount--;
                        m_Stack.RemoveAt(i);
                        break;
                    }
                }
                if (Operand == null)
                    throw (new ArgumentOutOfRangeException("Stack did not have any operands contained in it when PopOperation was called."));
                return Operand.Value;
            }
            public ExpressionType PeekType()
            {
                return PeekType(0);
            }
            /// <summary>
            /// Index counts down from the top, with 0 as the top entry. Any index outside the stack
            /// gives None instead of throwing, which lets DoOperation test three positions on a
            /// short stack.
            /// </summary>
            public ExpressionType PeekType(int Index)
            {
                if (Index < 0 || Index >= m_Stack.Count)
                    return (ExpressionType.None);
                KeyValuePair<ExpressionType, object> CurStack = m_Stack[m_Stack.Count - Index - 1];
                return CurStack.Key;
            }
            /// <summary>
            /// Reads the top entry only; unlike the typed peeks, an empty stack makes the list
            /// indexer throw.
            /// </summary>
            public ExpressionType Peek(out string Operator, out double? Operand)
            {
                KeyValuePair<ExpressionType, object> CurStack = m_Stack[m_Stack.Count - 1];
                Operator = null;
                Operand = null;
                switch (CurStack.Key)
                {
                    case ExpressionType.Operand:
                        Operand = (double)((OperandContainer<double>)CurStack.Value).Value;
                        break;
                    case ExpressionType.Operator:
                        Operator = (string)CurStack.Value;
                        break;
                }
                return (CurStack.Key);
            }
            public ExpressionType Pop(out string Operator, out double? Operand)
            {
                KeyValuePair<ExpressionType, object> CurStack = m_Stack[m_Stack.Count - 1];
                m_Stack.RemoveAt(m_Stack.Count - 1);
                Operator = null;
                Operand = null;
                switch (CurStack.Key)
                {
                    case ExpressionType.Operand:
                        m_OperandCount--;
                        Operand = (double)((OperandContainer<double>)CurStack.Value).Value;
                        break;
                    case ExpressionType.Operator:
                        m_OperationCount--;
                        Operator = (string)CurStack.Value;
                        break;
                }
                return (CurStack.Key);
            }
            public int Count
            {
                get
                {
                    return m_Stack.Count;
                }
            }
            public int OperandCount
            {
                get
                {
                    return m_OperandCount;
                }
            }
            public int OperationCount
            {
                get
                {
                    return m_OperationCount;
                }
            }
        };
        private const string m_AddOperator = "+";
        private const string m_SubtractOperator = "-";
        private const string m_MultiplyOperator = "*";
        private const string m_DivideOperator = "/";
        private const string m_LParensOperator = "(";
        private const string m_RParensOperator = ")";

        private const string m_GreaterThanOperator = ">";
        private const string m_LessThanOperator = "<";
        private const string m_GreaterThanOrEqualOperator = ">=";
        private const string m_LessThanOrEqualOperator = "<=";
        private const string m_IsEqualOperator = "==";
        private const string m_NotEqualOperator = "!=";
        private const string m_AssignmentOperator = "=";

        /// <summary>
        /// Gives each operator a rank, and a lower rank binds tighter: "*" (1) is applied before
        /// "+" (2), and "&gt;" (3) before "&gt;=" (4).
        /// </summary>
        private static Dictionary<string, int> m_Operators = null;
        /// <summary>
        /// Holds the length of the longest operator, 2 with this table, so the scanners try a
        /// two-character match before a one-character one.
        /// </summary>
        private static readonly int m_MaxOperatorSize;

        static ExpressionParser()
        {
            m_Operators = new Dictionary<string, int>();
            m_Operators.Add(m_LParensOperator, 0);
            m_Operators.Add(m_MultiplyOperator, 1);
            m_Operators.Add(m_DivideOperator, 1);
            m_Operators.Add(m_AddOperator, 2);
            m_Operators.Add(m_SubtractOperator, 2);
            m_Operators.Add(m_GreaterThanOperator, 3);
            m_Operators.Add(m_LessThanOperator, 3);
            m_Operators.Add(m_GreaterThanOrEqualOperator, 4);
            m_Operators.Add(m_LessThanOrEqualOperator, 4);
            m_Operators.Add(m_IsEqualOperator, 4);
            m_Operators.Add(m_NotEqualOperator, 4);
            m_Operators.Add(m_RParensOperator, 5);

            foreach (KeyValuePair<string, int> KVPair in m_Operators)
                m_MaxOperatorSize = Math.Max(m_MaxOperatorSize, KVPair.Key.Length);
        }

        /// <summary>
        /// True only when the first "=" is not part of a known operator; "a==b" gives false because
        /// "==" matches, "a=b" gives true. Index holds the position of that first "=", or -1.
        /// </summary>
        public static bool ContainsAssignment(string Expression, out int Index)
        {
            Index = -1;
            bool Matched = false;
            string FoundOperator = String.Empty;

            if ((Index = Expression.IndexOf(m_AssignmentOperator)) > -1)
            {
                Matched = true;
                // Looks one character back so that an "=" ending ">=", "<=", "==" or "!=" does not
                // count; for "a>=b" the "=" is at 2 and the substring from 1 is ">=".
                if (Index > 0 && m_Operators.ContainsKey(Expression.Substring(Index - 1, 2)))
                    Matched = false;
                // Then tries the operators that start at the "=" itself, longest first; only "=="
                // can match, since a lone "=" is not in the table.
                for (int j = Index + m_MaxOperatorSize - 1; j >= Index && Matched != false; j--)
                {
                    if (j < Expression.Length)
                    {
                        FoundOperator = Expression.Substring(Index, j - Index + 1);
                        if (m_Operators.ContainsKey(FoundOperator))
                        {
                            Matched = false;
                        }
                    }
                }
            }
            return Matched;
        }

        /// <summary>
        /// Reports the leftmost position where any known operator starts, trying the longer
        /// candidate at each position first; "x&gt;=1" gives Index 1. A leading sign counts, so
        /// "-5" gives true with Index 0, and text without operators gives false with Index -1.
        /// </summary>
        public static bool ContainsOperator(string Expression, out int Index)
        {
            Index = -1;
            bool Matched = false;
            string FoundOperator = String.Empty;
            for (int i = 0; i < Expression.Length && Matched == false; i++)
            {
                char c = Char.ToUpper(Expression[i]);

                for (int j = i + m_MaxOperatorSize - 1; j >= i && Matched == false; j--)
                {
                    if (j < Expression.Length)
                    {
                        FoundOperator = Expression.Substring(i, j - i + 1);
                        if (m_Operators.ContainsKey(FoundOperator))
                        {
                            Matched = true;
                            Index = i;
                        }
                    }
                }
            }
            return Matched;
        }

        /// <summary>
        /// Treats any text between operators as an operand, so a malformed number, an unknown name
        /// or an unbalanced parenthesis ends in ArithmeticException, and "8/0" ends in the
        /// divide-by-zero one. Traced: "2+3*4" stacks "(", 2, "+", 3, "*", 4; the closing ")"
        /// reduces 3*4 to 12, then 2+12 to 14, then removes "(" and leaves 14.
        /// </summary>
        public static double CalculateExpression(string Expression)
        {
            ExpressionStack Expressions = new ExpressionStack();
            // Only the space character is removed before tokenizing, so "1 2" reads as the operand
            // 12.
            Expression = Expression.Replace(" ", "");
            StringBuilder OperandFormulator = new StringBuilder();
            string FoundOperator = String.Empty;
            bool Matched = false;
            Double Result = 0;
            // The implicit outer "(" is closed by the ")" sent after the loop, so the whole input
            // reduces as one group.
            Expressions.PushOperator(m_LParensOperator);
            for (int i = 0; i < Expression.Length; i++)
            {
                Char c = Char.ToUpper(Expression[i]);
                Matched = false;
                FoundOperator = String.Empty;
                // Tries the two-character candidate before the single one, so ">=" is read as one
                // operator and not as ">" followed by "=".
                for (int j = i + m_MaxOperatorSize - 1; j >= i && !Matched; j--)
                {
                    if (j < Expression.Length)
                    {
                        FoundOperator = Expression.Substring(i, j - i + 1);
                        if (m_Operators.ContainsKey(FoundOperator))
                        {
                            Matched = true;
                            // Moves i to the operator's last character; the loop increment then
                            // steps past it.
                            i = j;
                        }
                    }
                }

                if (Matched)
                {
                    // An operator ends the pending operand text. Two operators in a row leave it
                    // empty and push nothing, which is how a leading or repeated sign later
                    // reaches UpdateOperand as a unary one.
                    if (OperandFormulator.Length > 0)
                    {
                        if (!ConvertValue(OperandFormulator.ToString(), out Result))
                            throw (new System.ArithmeticException("Expression not properly formatted: " + Expression));
                        OperandFormulator.Remove(0, OperandFormulator.Length);
                        UpdateOperand(Expressions, Result);
                    }
                    UpdateOperator(Expressions, FoundOperator);
                }
                else
                {
                    // Everything that starts no operator, including letters, dots and a lone "=",
                    // is collected as operand text.
                    OperandFormulator.Append(Expression[i]);
                }
            }
            if (OperandFormulator.Length > 0)
            {
                if (!ConvertValue(OperandFormulator.ToString(), out Result))
                    throw (new System.ArithmeticException("Expression not properly formatted: " + Expression));
                UpdateOperand(Expressions, Result);
            }

            UpdateOperator(Expressions, m_RParensOperator);

            // A well-formed input leaves only the result. "(1" leaves the outer "(" under 1, and
            // "1)" leaves an unmatched ")" pushed by the final close, so both throw here.
            if (Expressions.Count != 1 || Expressions.OperandCount != 1)
                throw (new System.ArithmeticException("Expression not properly formatted: " + Expression));
            return (Expressions.PopOperand());
        }

        /// <summary>
        /// Reduces only when the top three entries are operand, operator, operand, so it stops at a
        /// "(" or at a waiting sign. The top operand is the right side: for 8, "-", 3 it computes
        /// 8-3. The result goes back through UpdateOperand so that a sign waiting beneath it can
        /// still apply.
        /// </summary>
        private static bool DoOperation(ExpressionStack Expressions)
        {
            double RVal = 0;
            double LVal = 0;
            string Operator = String.Empty;
            bool DidOperation = false;
            if (Expressions.PeekType(0) == ExpressionStack.ExpressionType.Operand &&
                Expressions.PeekType(1) == ExpressionStack.ExpressionType.Operator &&
                Expressions.PeekType(2) == ExpressionStack.ExpressionType.Operand)
            {
                RVal = Expressions.PopOperand();
                Operator = Expressions.PopOperation();
                LVal = Expressions.PopOperand();
                UpdateOperand(Expressions, PerformCalculation(LVal, RVal, Operator));
                DidOperation = true;
            }
            return DidOperation;
        }

        private static void UpdateOperand(ExpressionStack Expressions, double Operand)
        {
            // Treats a "+" or "-" on top as a sign instead of a binary operator when the entry
            // below it is another operator or there is none; the sign is popped and 0 plus or
            // minus the value is pushed. For "2*-3" the stack holds 2, "*", "-" when 3 arrives, so
            // -3 is pushed and the result is -6.
            if (Expressions.PeekType(0) == ExpressionStack.ExpressionType.Operator)
            {
                if (Expressions.PeekOperation() == m_SubtractOperator || Expressions.PeekOperation() == m_AddOperator)
                {
                    if (Expressions.PeekType(1) == ExpressionStack.ExpressionType.Operator || Expressions.Count == 1)
                    {
                        string Operation = Expressions.PopOperation();
                        Expressions.PushOperand(PerformCalculation(0, Operand, Operation));
                        return;
                    }
                }
            }

            Expressions.PushOperand(Operand);
        }

        /// <summary>
        /// A ")" reduces back to the nearest "(" and then removes it; any other operator first
        /// reduces the top while the waiting operator binds at least as tightly, which keeps
        /// same-rank operators left to right: "8-3-2" gives 3.
        /// </summary>
        private static void UpdateOperator(ExpressionStack Expressions, string CurOperator)
        {
            string OpPremult = String.Empty;
            if (CurOperator == m_RParensOperator)
            {
                while (Expressions.OperationCount >= 1 && Expressions.OperandCount >= 1)
                {
                    // Reduces until the top is an operand sitting on "(". That "(" is removed and
                    // the operand re-entered through UpdateOperand so a sign before the
                    // parenthesis applies; "-(3)" gives -3.
                    if (Expressions.PeekType() == ExpressionStack.ExpressionType.Operand && Expressions.PeekOperation() == m_LParensOperator)
                    {
                        OpPremult = Expressions.PopOperation();
                        if (Expressions.PeekType() == ExpressionStack.ExpressionType.Operand)
                            UpdateOperand(Expressions, Expressions.PopOperand());
                        break;
                    }
                    else if (!DoOperation(Expressions))
                        break;
                }
                // When no "(" was found, the ")" is pushed as an operator. It is never reduced, so
                // the final check in CalculateExpression rejects the expression.
                if (OpPremult != m_LParensOperator)
                    Expressions.PushOperator(m_RParensOperator);
            }
            else
            {
                // Reduces while the waiting operator's rank is not above the new one, which keeps
                // same-rank operators left to right: in "8/4*2", 8/4 is reduced before "*" is
                // pushed, giving 4. A failing DoOperation, as when "(" or a sign is the nearest
                // operator, also stops the loop.
                while (Expressions.OperandCount >= 1 && Expressions.OperationCount >= 1)
                {
                    if (m_Operators[Expressions.PeekOperation()] > m_Operators[CurOperator] || !DoOperation(Expressions))
                        break;
                }

                Expressions.PushOperator(CurOperator);
            }
        }

        /// <summary>
        /// Comparisons return 1 for true and 0 for false, so they can feed further arithmetic;
        /// "2&gt;1+1" gives 0 because "+" binds tighter.
        /// </summary>
        private static double PerformCalculation(double LVal, double RVal, string Operator)
        {
            double Result = 0;
            switch (Operator)
            {
                case m_AddOperator:
                    Result = LVal + RVal;
                    break;
                case m_SubtractOperator:
                    Result = LVal - RVal;
                    break;
                case m_MultiplyOperator:
                    Result = LVal * RVal;
                    break;
                case m_DivideOperator:
                    // A zero divisor throws instead of producing infinity or NaN.
                    if (RVal == 0)
                        throw (new System.ArithmeticException("Divide by zero exception."));
                    Result = LVal / RVal;
                    break;
                case m_GreaterThanOperator:
                    Result = Convert.ToDouble(LVal > RVal);
                    break;
                case m_LessThanOperator:
                    Result = Convert.ToDouble(LVal < RVal);
                    break;
                case m_GreaterThanOrEqualOperator:
                    Result = Convert.ToDouble(LVal >= RVal) ;
                    break;
                case m_LessThanOrEqualOperator:
                    Result = Convert.ToDouble(LVal <= RVal);
                    break;
                case m_IsEqualOperator:
                    Result = Convert.ToDouble(LVal == RVal);
                    break;
                case m_NotEqualOperator:
                    Result = Convert.ToDouble(LVal != RVal);
                    break;
                default:
                    throw (new System.ArithmeticException("Value is not an operator: " + Operator));
            }

            return Result;
        }

        /// <summary>
        /// Reads a "0x" prefix in either case as unsigned 64-bit hex, so "0x1F" gives 31. Other
        /// text goes through Double.TryParse with the current culture, and true or false in any
        /// letter case gives 1 or 0. Anything else returns false with Result 0.
        /// </summary>
        private static bool ConvertValue(string Value, out double Result)
        {
            bool Matched = false;
            UInt64 nVal;
            bool Hex = false;
            Result = 0;

            if (Value.Length >= 2 && Value.Substring(0, 2).ToLower() == "0x")
            {
                Hex = true;
                Value = Value.Substring(2, Value.Length - 2);
            }


            if (Hex && UInt64.TryParse(Value, System.Globalization.NumberStyles.HexNumber, null, out nVal))
            {
                Result = nVal;
                Matched = true;
            }
            else if (!Hex && Double.TryParse(Value, out Result))
                Matched = true;
            else if (Value.ToLower() == Boolean.TrueString.ToLower())
            {
                Matched = true;
                Result = Convert.ToDouble(true);
            }
            else if (Value.ToLower() == Boolean.FalseString.ToLower())
            {
                Matched = true;
                Result = Convert.ToDouble(false);
            }

            return Matched;
        }
    }
}
