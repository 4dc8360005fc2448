/*
 * Builds the default paths of the ADIF log files that two logging programs write under the local
 * application data folder.
 */
using System;

namespace LANNONOR.NewRecordWatcher
{
    public class AppPaths
    {
        public string WSJT_X => System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), @"WSJT-X\wsjtx_log.adi");
        public string JTDX => System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), @"JTDX\wsjtx_log.adi");
    }
}
