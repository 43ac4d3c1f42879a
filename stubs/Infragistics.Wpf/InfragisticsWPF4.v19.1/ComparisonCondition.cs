// Stand-in for Infragistics' ComparisonCondition (namespace Infragistics): own code, written from
// what the callers use.
using System;
using System.Globalization;

namespace Infragistics
{
    /// <summary>How a value is compared with a condition's value.</summary>
    public enum ComparisonOperator { Equals, Contains, StartsWith }

    /// <summary>One test of a value: the operator and, where set, the value to compare with.</summary>
    public class ComparisonCondition
    {
        public ComparisonCondition() { }

        public ComparisonCondition(ComparisonOperator op, object value)
        {
            Operator = op;
            FilterValue = value;
        }

        public ComparisonOperator Operator { get; set; }

        public object FilterValue { get; set; }

        /// <summary>Compares the texts of both values, ignoring case.</summary>
        internal static bool Compare(ComparisonOperator op, object value, object other)
        {
            string a = Convert.ToString(value, CultureInfo.CurrentCulture) ?? string.Empty;
            string b = Convert.ToString(other, CultureInfo.CurrentCulture) ?? string.Empty;
            switch (op)
            {
                case ComparisonOperator.Contains: return a.IndexOf(b, StringComparison.CurrentCultureIgnoreCase) >= 0;
                case ComparisonOperator.StartsWith: return a.StartsWith(b, StringComparison.CurrentCultureIgnoreCase);
                default: return string.Equals(a, b, StringComparison.CurrentCultureIgnoreCase);
            }
        }
    }
}
