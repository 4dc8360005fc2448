/*
 * Lets callers that pass plain integers look up special folder paths. GetFolderPath casts the
 * integer to the framework's Environment.SpecialFolder enum and returns the resolved path.
 * SpecialFolders returns an object whose read-only properties hold the integer codes to pass in,
 * such as GetFolderPath(SpecialFolders.Fonts).
 */
using System;

namespace LANNONOR.UtilFunctions.COM.System
{
    public class Environment
    {
        /// <summary>
        /// Builds a new instance on every read, but the values are fixed, so any instance gives the
        /// same codes. Because it is declared as object, callers reach its properties only through
        /// late binding or a cast.
        /// </summary>
        public object SpecialFolders => new _SpecialFolders();

        /// <summary>
        /// There is no range check before the cast, so an undefined number makes the framework
        /// throw ArgumentException. If the folder does not exist on this machine, the result is an
        /// empty string.
        /// </summary>
        public string GetFolderPath(int SpecialFolder) =>
            global::System.Environment.GetFolderPath((global::System.Environment.SpecialFolder)SpecialFolder);

        public class _SpecialFolders
        {
            /// <summary>
            /// This has no initializer, so it reads as 0, the default for int.
            /// </summary>
            public int Desktop { get; }
            
            /// <summary>
            /// Each value is cast straight to the enum, so it picks whichever enum member has that
            /// number. Numbers with no property here, such as 3, 4, 10 and 12, can still be passed
            /// directly.
            /// </summary>
            public int Programs { get; } = 2;
            public int Personal { get; } = 5;
            /// <summary>
            /// This has the same code as Personal, so both resolve to the same folder.
            /// </summary>
            public int MyDocuments { get; } = 5;
            public int Favorites { get; } = 6;
            public int Startup { get; } = 7;
            public int Recent { get; } = 8;
            public int SendTo { get; } = 9;
            public int StartMenu { get; } = 11;
            public int MyMusic { get; } = 13;
            public int MyVideos { get; } = 14;
            public int DesktopDirectory { get; } = 16;
            public int MyComputer { get; } = 17;
            public int NetworkShortcuts { get; } = 19;
            public int Fonts { get; } = 20;
            public int Templates { get; } = 21;
            public int CommonStartMenu { get; } = 22;
            public int CommonPrograms { get; } = 23;
            public int CommonStartup { get; } = 24;
            public int CommonDesktopDirectory { get; } = 25;
            public int ApplicationData { get; } = 26;
            public int PrinterShortcuts { get; } = 27;
            public int LocalApplicationData { get; } = 28;
            public int InternetCache { get; } = 32;
            public int Cookies { get; } = 33;
            public int History { get; } = 34;
            public int CommonApplicationData { get; } = 35;
            public int Windows { get; } = 36;
            public int System { get; } = 37;
            public int ProgramFiles { get; } = 38;
            public int MyPictures { get; } = 39;
            public int UserProfile { get; } = 40;
            public int SystemX86 { get; } = 41;
            public int ProgramFilesX86 { get; } = 42;
            public int CommonProgramFiles { get; } = 43;
            public int CommonProgramFilesX86 { get; } = 44;
            public int CommonTemplates { get; } = 45;
            public int CommonDocuments { get; } = 46;
            public int CommonAdminTools { get; } = 47;
            public int AdminTools { get; } = 48;
            public int CommonMusic { get; } = 53;
            public int CommonPictures { get; } = 54;
            public int CommonVideos { get; } = 55;
            public int Resources { get; } = 56;
            public int LocalizedResources { get; } = 57;
            public int CommonOemLinks { get; } = 58;
            public int CDBurning { get; } = 59;
        }
    }
}
