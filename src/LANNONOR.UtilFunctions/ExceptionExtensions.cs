using System;
using System.Collections.Generic;

namespace LANNONOR.UtilFunctions
{
    /// <summary>
    /// Turns an exception and its chain of inner exceptions into one text, one message a line,
    /// outermost first.
    /// </summary>
    public static class ExceptionExtensions
    {
        public static string WalkExceptionMessages(this Exception ex)
        {
            List<string> messages = new List<string>();
            for (Exception e = ex; e != null; e = e.InnerException)
            {
                messages.Add(e.Message);
            }
            return string.Join(Environment.NewLine, messages);
        }

        public static string WalkExceptions(this Exception ex)
        {
            return WalkExceptionMessages(ex);
        }

        public static string ExpandExceptionToMessage(this Exception ex)
        {
            return WalkExceptionMessages(ex);
        }
    }
}
