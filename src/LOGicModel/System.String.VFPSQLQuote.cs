/*
 * Wraps a string in whichever VFP string delimiter it does not contain.
 */
using System.Linq;

namespace LOGicModel
{
    public static class Extensions
    {
        /// <summary>
        /// Smart quote for strings (VFP SQL strings)
        /// </summary>
        public static string VFPSQLQuote(this string s)
        {
            if (s.Contains('"'))
            {
                if (s.Contains('\''))
                {
                    // All three delimiters appear, so brackets become parentheses and the call
                    // repeats, which then picks brackets. For example, a"b'[c] becomes [a"b'(c)].
                    if (s.Contains('[') || s.Contains(']'))
                    {
                        return VFPSQLQuote(s.Replace('[', '(').Replace(']', ')'));
                    }
                    else
                        return "[" + s + "]";
                }
                else
                    return "'" + s + "'";
            }
            // With no double quote inside, double quotes are used even if ' or brackets appear.
            return '"' + s + '"';
        }
    }
}
