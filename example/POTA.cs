/*
 * Polls a spot feed and parses QSL routes from the command line. Cmd_pota creates one POTA object
 * and calls Request on it repeatedly, printing each returned spot. When Request yields null it
 * prints the object's status code and message instead. Cmd_qsl chains QSL.Process, FindVia and
 * GetViaFromQSLInfo over the joined arguments.
 */
using System;
using LANNONOR.POTAApp;
using LANNONOR.Spots;

namespace Example
{
    static partial class Program
    {
        /// <summary>pota [POLLS]: polls the feed (POTA_URL, else the fixed one) POLLS times, default 2</summary>
        static void Cmd_pota(string[] a)
        {
            // The using block disposes the POTA object after the last poll, and also if a poll
            // throws.
            using (var pota = new POTA())
            {
                Console.WriteLine("URL " + pota.URL);
                // Without an argument two polls run. A non-numeric argument makes int.Parse throw
                // before any poll, and zero or a negative count skips the loop.
                int polls = a.Length > 0 ? int.Parse(a[0]) : 2;
                for (int i = 1; i <= polls; i++)
                {
                    Spot[] spots = pota.Request();
                    // A null result skips both the spot loop and the summary line, so that poll
                    // prints only its status.
                    if (spots == null)
                    {
                        Console.WriteLine("poll {0}: null StatusCode=\"{1}\" StatusMessage=\"{2}\"", i, pota.StatusCode, pota.StatusMessage);
                        continue;
                    }
                    foreach (Spot s in spots)
                    {
                        Console.WriteLine("poll {0}: {1} {2} {3} by {4} at {5:yyyy-MM-dd HH:mm} \"{6}\"", i, s.ID, s.Call, s.Freq, s.Spot_by, s.Spot_datet, s.Comment);
                    }
                    Console.WriteLine("poll {0}: {1} (processed {2})", i, pota.StatusText, pota.ProcessedListCount);
                }
            }
        }

        /// <summary>qsl "TEXT": the QSL route in a spot comment</summary>
        static void Cmd_qsl(string[] a)
        {
            string processed = QSL.Process(string.Join(" ", a));
            // The ?? only guards the printing; a null from FindVia is passed to GetViaFromQSLInfo
            // unchanged.
            string info = QSL.FindVia(processed);
            Console.WriteLine("Process=\"{0}\" FindVia=\"{1}\" GetViaFromQSLInfo=\"{2}\"", processed, info ?? "null", QSL.GetViaFromQSLInfo(info) ?? "null");
        }
    }
}
