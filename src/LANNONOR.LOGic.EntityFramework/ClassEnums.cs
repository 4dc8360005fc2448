/*
 * Maps the integer log source codes 1 to 8 to fixed description strings. SourceEnums exposes the
 * same codes as read-only properties, and Enums reaches them through its Log instance.
 */
namespace LANNONOR.LOGic.EntityFramework
{
    public class Log
    {
        private string[] sourceDescr = { "LogForm", "ADIFImport", "LoTWUpload", "LotWDownload", "eQSLUpload", "eQSLDownload", "AutoAdifLogging", "ClubLogUpload"};

        public string GetSourceDescription(int source)
        {
            // Codes are one-based, so code 3 reads sourceDescr[2], "LoTWUpload"; any code outside
            // 1 to 8 returns an empty string.
            if (source < 1 || source > 8)
                return "";
            else
                return sourceDescr[source - 1];
                         
        }

        public SourceEnums Source { get; } = new SourceEnums();

        public class SourceEnums
        {
            public int LogForm { get; } = 1;
            public int ADIFImport { get; } = 2;
            public int LoTWUpload { get; } = 3;
            public int LoTWDownload { get; } = 4;
            public int eQSLUpload { get; } = 5;
            public int eQSLDownload { get; } = 6;
            public int AutoAdifLogging { get; } = 7;
            public int ClubLogUpload { get; } = 8;

        }
    }



    public class Enums
    {
        public Log Log { get; } = new Log();
    }
}
