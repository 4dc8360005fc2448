/*
 * Normalizes a spot's free-text QSL information and extracts a route from it. Process uppercases
 * the text and folds variants into keywords such as BUREAU, HOMECALL and LOTWONLY. FindVia strips
 * NotQSL phrases and returns the text after the first IsQSL trigger, or the whole text when an
 * OtherQSL keyword appears. GetViaFromQSLInfo turns keywords or a leading callsign into a short
 * label.
 */
using System;
using LANNONOR.UtilFunctions;
using System.Collections.Generic;
using LANNONOR.UtilFunctions.HamFunctions;
using System.Linq;
using System.ComponentModel;
using System.Text.RegularExpressions;

namespace LANNONOR.POTAApp
{
    public static class QSL
    {
        /// <summary>
        /// Inserted after non-alphanumerics are replaced, so that step can't turn it into a space;
        /// FindVia skips exactly its one character.
        /// </summary>
        private const string ViaMarker = "\t";

        //Turns out that some of the following texts can be read by the code in FindVia so are removed in advance.
        private static List<string> NotQSL = new List<string>()
        {
            "VIA AURORA",
            "AURORA",
            "VIA LONG PATH",
            "VIA LONGPATH",
            "VIA LP ",
            "VIA LP!",
            "VIA SHORT PATH",
            "VY STRONG",
            "GUD SIGS",
            "CQ CQ",
            "CQCQ",
            "QSL INFO PSE",
            "QSL ROUTE PSE",
            "QSL ROUTE?",
            "QSL INFO?",
            "OLIVIA",
            "PSE QSL",
            "QSL VIA ?",
            "QSL VIA?",
            "MNG PSE",
            "RCVD QSL",
            "QSL RCVD",
            "TNX QSL",
            "QSL-QRZ",
            "QSL - QRZ",
            "NOT LOTW",
        };

        /// <summary>
        /// Matched as substrings, so VIA fires inside words too: OLIVIA would become OLI plus the
        /// marker, hence its NotQSL entry.
        /// </summary>
        static List<string> IsQSL = new List<string>()
        {
            "VIA",
            "QSL TO",
            "QSL BY",
            "QSL VIA",
            "QSL MGR",
            "QSLMNG",
            "QSL INFO",
            "QSL MANAGER",
            "QSL MGR",
            "QSL INFO",
            "QSL V",
            "QSL",
            "QSL/",
            "VIA/",
        };

        /// <summary>
        /// GetViaFromQSLInfo reads these by index (0 LOTW, 1 LOTWONLY, 2 EQSL, 3 BUREAU, 4
        /// HOMECALL), so reordering changes its results.
        /// </summary>
        static List<string> OtherQSL = new List<string>()
        {
            "LOTW",
            "LOTWONLY",
            "EQSL",
            "BUREAU",
            "HOMECALL",
        };

        static QSL()
        {
            // Longer phrases are removed first, so "VIA AURORA" goes whole before "AURORA" can break it.
            NotQSL = NotQSL.SortBy(x => x.Length, ListSortDirection.Descending).ToList();   //give longer items precedence
            IsQSL = IsQSL.SortBy(x => x.Length, ListSortDirection.Descending).ToList();   //give longer items precedence - only important if one item contains another
        }

        public static string Process(string Info)
        {
            Info = UtilFunctions.UtilFunctions.Deb(Info.ToUpper(),' ');
            Info = " " + Info;
            Info = Info.Replace("BURU", "BUREAU");
            Info = Info.Replace("BURO", "BUREAU");
            Info = Info.Replace(" HOME CALL", "HOMECALL");
            // Matches HC only as a whole word, so a callsign such as HC1ABC stays.
            Info = Regex.Replace(Info, @" HC\b", "HOMECALL");
            Info = Info.Replace(" H C", "HOMECALL");
            Info = Info.Replace(" LOTW ONLY", "LOTWONLY");
            Info = Info.Replace(" ONLY LOTW", "LOTWONLY");

            // The leading space is dropped again, so GetViaFromQSLInfo finds a leading "BUREAU" as its first word.
            return Info.Trim();
        }

        /// <summary>
        /// Matching is case-sensitive against uppercase lists. Example: in "QSL VIA W1AW", "QSL
        /// VIA" becomes the marker and the rest trims to "W1AW"; "QSL VIA" alone leaves nothing and
        /// returns null.
        /// </summary>
        public static string FindVia(string Info)
        {
            foreach (string NoWay in NotQSL)
            {
                Info = Info.Replace(NoWay, "");
            }
            // A keyword found even inside a longer word returns the text untrimmed; "NOT LOTW" was
            // removed above, so it doesn't count.
            foreach (string Other in OtherQSL)
            {
                if(Info.IndexOf(Other)>-1)
                {
                    return Info;
                }
            }

            Info = UtilFunctions.UtilFunctions.ReplaceNonAlphaNumeric(Info, new char[] { '/' }, " ");

            foreach (string Trigger in IsQSL)
            {
                Info = Info.Replace(Trigger, ViaMarker);   //replace trigger with a marker
            }

            // Only the first marker splits; later triggers stay as tabs inside the result.
            int pos = Info.IndexOf(ViaMarker);
            if (pos == -1)
            {
                return null;
            }

            string via = Info.Substring(pos+1).Trim();
            if(via.Length==0)
            {
                return null;
            }
            return via;
        }

        public static string GetViaFromQSLInfo(string QSLInfo)
        {
            if (QSLInfo == null)
            {
                return null;
            }
            // Comparisons are on whole words and run in order, so "BUREAU OR LOTW" returns LOTW
            // rather than BUREAU.
            string[] Words = QSLInfo.Split(' ');
            if (Words[0] == OtherQSL[4])
            { 
                return "HOME CALL";
            }
            if (Words[0] == OtherQSL[1])
            {
                return "LOTW ONLY";
            }
            if (Words.Any(x => x == OtherQSL[0]))
            {
                if (Words.Any(x => x == OtherQSL[2]))
                {
                    return "LOTW OR EQSL";
                }
            }
            if (Words.Any(x => x == OtherQSL[0]))
            {
                return OtherQSL[0];
            }
            if (Words.Any(x => x == OtherQSL[2]))
            {
                return OtherQSL[2];
            }
            // LOTW and EQSL returned above, so only a leading BUREAU or a leading callsign that
            // isn't also a grid square reach here.
            if ((Words[0].IsCallsign() && !Words[0].IsGridSquare()) || (Words[0] == OtherQSL[3] || Words[0] == OtherQSL[0] || Words[0] == OtherQSL[2]))
            {
                return Words[0];
            }
            return null;
        }
    }
}
