using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;

namespace LANNONOR.UtilFunctions
{
    public static class UtilFunctions
    {
        /// <summary>
        /// Trims the character from both ends and collapses each run of it inside the text to one.
        /// </summary>
        public static string Deb(this string s, char c)
        {
            string twice = new string(c, 2);
            string single = c.ToString();
            s = s.Trim(c);
            while (s.Contains(twice))
            {
                s = s.Replace(twice, single);
            }
            return s;
        }

        /// <summary>
        /// Replaces every character that is neither a letter, a digit nor one of keep with replacement.
        /// </summary>
        public static string ReplaceNonAlphaNumeric(string s, char[] keep, string replacement)
        {
            StringBuilder sb = new StringBuilder();
            foreach (char ch in s)
            {
                if (char.IsLetterOrDigit(ch) || keep.Contains(ch))
                {
                    sb.Append(ch);
                }
                else
                {
                    sb.Append(replacement);
                }
            }
            return sb.ToString();
        }

        public static IEnumerable<T> SortBy<T, K>(this IEnumerable<T> list, Func<T, K> key, ListSortDirection direction)
        {
            return direction == ListSortDirection.Ascending ? list.OrderBy(key) : list.OrderByDescending(key);
        }
    }
}
