using System.Text.RegularExpressions;

namespace LANNONOR.UtilFunctions.HamFunctions
{
    /// <summary>
    /// Checks whether a word has the form of an amateur callsign or a Maidenhead grid square.
    /// </summary>
    public static class StringChecks
    {
        // Optional prefix "DL/", the prefix, a digit or more, a suffix of 1 to 4 letters, optional "/P".
        static readonly Regex CallsignPattern = new Regex(@"^(?:[A-Z0-9]{1,4}/)?(?:[0-9]?[A-Z]{1,3}|[A-Z][0-9])[0-9]{1,4}[A-Z]{1,4}(?:/[A-Z0-9]{1,4})?$", RegexOptions.IgnoreCase);
        // Field (two letters A-R), square (two digits), then optionally subsquare (two letters A-X) and extended square (two digits).
        static readonly Regex GridSquarePattern = new Regex(@"^[A-R]{2}[0-9]{2}(?:[A-X]{2}(?:[0-9]{2})?)?$", RegexOptions.IgnoreCase);

        public static bool IsCallsign(this string s)
        {
            return s != null && CallsignPattern.IsMatch(s);
        }

        public static bool IsGridSquare(this string s)
        {
            return s != null && GridSquarePattern.IsMatch(s);
        }
    }
}
