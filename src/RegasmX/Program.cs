/*
 * Registers or unregisters every .NET assembly that matches a path with a wildcard for COM, and
 * with /tlb also registers or unregisters a .tlb file of the same name beside each one. Main first
 * reads all arguments into static flags, then expands the path into a file list, then loads each
 * file and passes it to RegistrationServices, counting successes. That count becomes the process
 * exit code. Type library work goes through the oleaut32 calls declared here. GenerateTLBFromAsm
 * and its exporter sink build a type library from an assembly, and the sink asks on the console
 * for the location of any referenced assembly.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.IO;

namespace RegasmX
{
    class Program
    {
        /// <summary>
        /// Options set by Main's argument loop and read for the rest of the run; silent is also
        /// read by the exporter sink.
        /// </summary>
        static private bool unregister = false;
        static private bool tlb = false;        
        static private bool silent = false;  
        static private bool help = false;
        /// <summary>
        /// SetCodeBase when /codebase is given, otherwise None; passed unchanged to
        /// RegisterAssembly.
        /// </summary>
        static private AssemblyRegistrationFlags regflags = AssemblyRegistrationFlags.None;        
        /// <summary>
        /// Holds the last argument that is not a known switch; an empty value means no file
        /// argument was given.
        /// </summary>
        static private string pathAndFile = "";
        /// <summary>
        /// Values passed as the regKind argument of LoadTypeLibEx; the register path uses
        /// RegKind_Register.
        /// </summary>
        private enum RegKind
        {
            RegKind_Default = 0,
            RegKind_Register = 1,
            RegKind_None = 2
        }

        /// <summary>
        /// Registers or unregisters TypeLibrary
        /// </summary>
        [DllImport("oleaut32.dll", CharSet=CharSet.Unicode, PreserveSig=false)]
        static extern uint LoadTypeLibEx(string strTypeLibName, Program.RegKind regKind, 
            [MarshalAs(UnmanagedType.Interface)] out ITypeLib2 typeLib);

        /// <summary>
        /// Used on the unregister path to open the .tlb so its attributes can be read.
        /// </summary>
        [DllImport("oleaut32.dll", CharSet = CharSet.Unicode, PreserveSig = false)]
        static extern uint LoadTypeLib(string strTypeLibName,
            [MarshalAs(UnmanagedType.Interface)] out ITypeLib2 TPpTypeLib);
      
        // Unregistra uma biblioteca de tipos
        [DllImport("oleaut32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        static extern uint UnRegisterTypeLib
            (
            [In] ref Guid libID,
            Int16 wVerMajor, 
            Int16 wVerMinor, 
            int lCID, 
            System.Runtime.InteropServices.ComTypes.SYSKIND tSysKind);

        static void Main(string[] args)
        {
            // Matching ignores case, and "silent" and "?" are accepted without a slash; each
            // unrecognized argument overwrites pathAndFile, so with two file arguments the last
            // one wins.
            foreach (string s in args)
            {
                switch (s.ToLower())
                {
                    case "/unregister":
                        unregister = true;
                        break;
                    case "/silent":
                    case "silent":
                        silent = true;                        
                        break;
                    case "/codebase":
                        regflags = AssemblyRegistrationFlags.SetCodeBase;
                        break;
                    case "/tlb":
                        tlb = true;
                        break;
                    case "/help":
                    case "/?":
                    case "?":
                        help = true;
                        break;
                    default:                        
                        pathAndFile = s;
                        break;
                }
            }

            // Show copyright unless in silent mode
            if (!silent)
            {
                Console.WriteLine("RegAsmX.  Register multiple assemblies using wildcard.\r\nCopyright 2011 by " +
                    "Sample Corp http://www.samplecorp.example\r\n");
                          
            }

            // showHelp ends the process with exit code 0, so nothing after this runs when help is
            // asked for or no arguments are given.
            if (help || args.Length == 0){showHelp();}
            // Splits the argument into folder and file pattern: "C:\libs\*.dll" gives folder
            // "C:\libs" and pattern "*.dll"; plain "*.dll" gives an empty folder, so the current
            // directory is searched instead.
            string path = pathAndFile == "" ? "" : Path.GetDirectoryName(pathAndFile);
            if (String.IsNullOrEmpty(path)) {path = Directory.GetCurrentDirectory();}

            // The pattern may hold * and ?, and Directory.GetFiles with this overload searches the
            // one folder only, not its subfolders.
            string[] files = pathAndFile == "" ? new string[0] : Directory.GetFiles(path, Path.GetFileName(pathAndFile));

            // Exit code -1 means no file matched, as the help text lists.
            if (files.Length == 0)
            {
                if (!silent)
                { Console.WriteLine("File(s) not found: {0}", pathAndFile); }
                Environment.Exit(-1);
            }
            
            // Number of files registered/unregistered
            int count = 0;

            // register/unregister the assemblies
            foreach (string file in files)
            {
                Assembly assembly = null;
                                
                // Load failures of any kind are swallowed here and handled just below as a null
                // assembly.
                try { assembly = Assembly.LoadFrom(file); }
                catch { }

                // The type library is looked up beside the assembly under the same base name:
                // "C:\libs\Foo.dll" gives "C:\libs\Foo.tlb".
                string tlbFilePathName =
                        Path.GetDirectoryName(file) + "\\" + Path.GetFileNameWithoutExtension(file) + ".tlb";
              
                if (assembly == null)
                {
                    // This message prints even in silent mode; the file is skipped and count is
                    // unchanged.
                    Console.WriteLine("Unable to load assembly {0}", file);
                    continue;
                }

                RegistrationServices regServices = new RegistrationServices();
                // UnregisterAssembly and RegisterAssembly return false when the assembly has no
                // types eligible for COM registration; only a true result adds to count.
                if (unregister)
                {
                    // unregister assembly
                    if (regServices.UnregisterAssembly(assembly))
                    {
                        count++;
                        if(!silent){Console.WriteLine("{0} unregistered successfully",file);}

                        // unregister the tlb
                        if (tlb && File.Exists(tlbFilePathName))
                        {                            
                            // The .tlb step runs only after the assembly itself was unregistered,
                            // and only with /tlb and an existing file; its result never changes
                            // count.
                            ITypeLib2 typeLib = null;
                            uint loadTypeLibHResult = LoadTypeLib(tlbFilePathName, out typeLib);

                            if (loadTypeLibHResult == 0)
                            {
                                // to unregister, we need to retrieve the 
                                // GUID, wMajorVerNum, lcid, wMinorVerNum, syskind
                                IntPtr pTypeLibAttr;
                                // GetLibAttr returns a pointer to memory owned by the type
                                // library; PtrToStructure copies it into a managed TYPELIBATTR, so
                                // the copied fields stay usable after ReleaseTLibAttr frees the
                                // pointer.
                                typeLib.GetLibAttr(out pTypeLibAttr);
                                System.Runtime.InteropServices.ComTypes.TYPELIBATTR libAttr = (System.Runtime.InteropServices.ComTypes.TYPELIBATTR)System.Runtime.InteropServices.Marshal.PtrToStructure(pTypeLibAttr, typeof (System.Runtime.InteropServices.ComTypes.TYPELIBATTR));

                                // Unregister the type library
                                uint hr = Program.UnRegisterTypeLib(
                                    ref libAttr.guid,
                                    libAttr.wMajorVerNum,
                                    libAttr.wMinorVerNum,
                                    libAttr.lcid,
                                    libAttr.syskind);

                                // Release TLB
                                typeLib.ReleaseTLibAttr(pTypeLibAttr);
                                // Type library results print only outside silent mode; the code
                                // treats zero as success and prints any other value in hex.
                                if (!silent)
                                {
                                    if (hr == 0)
                                    {
                                        Console.WriteLine("{0} unregistered successfully", tlbFilePathName);
                                    }
                                    else
                                    {
                                        Console.WriteLine("{0} unregistration failed. hResult={1:x}", tlbFilePathName, hr);
                                    }
                                }
                            }                        
                        }
                    }
                    else
                    {
                        if (!silent)
                        {Console.WriteLine("{0} failed to unregister. Contains no eligible types", file);}
                    }
                }
                else
                {
                    // register assembly
                    if (regServices.RegisterAssembly(assembly, regflags))
                    {
                        count++;
                        if (!silent) { Console.WriteLine("{0} registered successfully",file); }

                        // register the tlb
                        if (tlb && File.Exists(tlbFilePathName))
                        {
                            // Load the Type Library
                            ITypeLib2 typeLib;
                            // With RegKind_Register the library is registered as part of loading
                            // it, so no separate registration call follows.
                            uint hr = LoadTypeLibEx(tlbFilePathName, RegKind.RegKind_Register, out typeLib);
                            if (!silent)
                            {
                                if (hr == 0)
                                {
                                    Console.WriteLine("{0} registered successfully", tlbFilePathName);
                                }
                                else
                                {
                                    Console.WriteLine("{0} registration failed. hResult={1:x}", tlbFilePathName, hr);
                                }
                            }
                        }
                    }
                    else
                    {
                        if (!silent) {Console.WriteLine("{0} failed to register. Contains no eligible types", file);}
                    }
                }
            }

            // Exit code should not be zero if anything was done
            // (zero is a success assembled mean in this case something had been
            //  registered or unregistered)
            if (!silent) { Console.WriteLine("\nExit code: {0} ",(count == 0 ? -2 : count)); }
            // The exit code is the number of files handled, or -2 when there were none: three
            // successful registrations exit with 3, and matches that all failed exit with -2.
            Environment.Exit(count == 0 ? -2 : count);            
        }

        /// <summary>
        /// Prints usage and then always ends the process with exit code 0, whether or not silent
        /// mode is on.
        /// </summary>
        static void showHelp()
        {
            Console.WriteLine("Syntax: RegAsm AssemblyFiles [Options]\r\n" +
            "\r\n" +
            "AssemblyFiles           Path and Name of assembly file, wildcard OK\r\n" +
            "\r\n" +
            "Options:\r\n" +
            "   /unregister          Unregister types\r\n" +
            "   /codebase            Set the code base in the registry\r\n" +
            "   /tlb                 Registers or unregisters Type Library (does not create).\r\n" +
            "   /silent              Silent mode. Prevents displaying of messages and copyright\r\n" +
            "   /? or /help          Display this usage message\r\n" +
            "\r\n" +
            "Exit Codes (check with %ERRORLEVEL%):\r\n" +
            "   -1                   No files match wildcard specification\r\n" +
            "   -2                   Files match wildcard specification, but no files registered or unregistered.\r\n" +
            "                        (probably are not .NET DLLs)\r\n" +
            "    0                   Help displayed (no error)\r\n" +
            "    >= 1                Number of files registered or unregistered (no error)\r\n" +
            "  \r\n");            
            Environment.Exit(0);
        }

        /// <summary>
        /// Manually Generates a TypeLibrary
        /// Derived Class needed to Retrieve the Type Library off of the disk.
        /// </summary>
        internal class ExporterNotiferSink : ITypeLibExporterNotifySink
        {
            /// <summary>
            /// Receives events from ConvertAssemblyToTypeLib; type-converted notices are dropped,
            /// and every other event is printed unless silent.
            /// </summary>
            public void ReportEvent(ExporterEventKind eventKind, int eventCode,
                string eventMsg)
            {
                // Code is not exactly priority but Informational
                if (eventKind != ExporterEventKind.NOTIF_TYPECONVERTED && !silent)
                {
                    Console.WriteLine("Event reported: {0}", eventMsg);
                }
            }
            /// <summary>
            /// Called by the converter when the exported assembly references another one; the user
            /// types a path, and GenerateTLBFromAsm builds a type library for it, which may in turn
            /// call back here for that assembly's own references.
            /// </summary>
            public object ResolveRef(Assembly assembly)
            {
                Console.WriteLine("MyTypeLibExporter encountered an assembly");
                Console.WriteLine("which referenced another assembly...");
                Console.WriteLine("Please enter the location to {0}",
                    assembly.FullName);
                string targetAssemblyPathAndName = Console.ReadLine();

                return GenerateTLBFromAsm(targetAssemblyPathAndName);
            }

        } // ExporterNotiferSink

        /// <summary>
        /// Exports the assembly at the given path to a type library named after it in the same
        /// folder, with the sink above handling events and references, then saves it to disk and
        /// returns it; returns null when LoadFrom yields null.
        /// </summary>
        static public ITypeLib GenerateTLBFromAsm(string pathToAssmebly)
        {
            ITypeLib typeLib = null;
            ExporterNotiferSink writer = new ExporterNotiferSink();
            Assembly asm = Assembly.LoadFrom(pathToAssmebly);
            if (asm != null)
            {
                // Same naming rule as in Main: "C:\libs\Foo.dll" becomes "C:\libs\Foo.tlb".
                string strippedName = Path.GetDirectoryName(pathToAssmebly) + "\\" + 
                    Path.GetFileNameWithoutExtension(pathToAssmebly) + ".tlb";
                ITypeLibConverter converter = new
                    System.Runtime.InteropServices.TypeLibConverter();
                typeLib = (ITypeLib)converter.ConvertAssemblyToTypeLib(asm,
                    strippedName,
                    TypeLibExporterFlags.None, writer);

                // Without this there is an error when you do a RegisterTypeLib or
                // LoadTypeLib.  Also, when you refresh Object Browser, this TLB
                // will be removed and deleted.
                UCOMICreateTypeLib utyp = (UCOMICreateTypeLib)typeLib;
                utyp.SaveAllChanges();

                return typeLib;
            }
            return null;
        }
    }

    /// <summary>
    /// A COM interface that derives from IUnknown only, so calls are bound by vtable slot and the
    /// methods must keep this declared order; GenerateTLBFromAsm casts the exported type library to
    /// it in order to call SaveAllChanges.
    /// </summary>
    [ComImport]
    [Guid("00020406-0000-0000-C000-000000000046")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(false)]

    interface UCOMICreateTypeLib
    {

        //CreateTypeInfo
        IntPtr CreateTypeInfo(
            string name,
            System.Runtime.InteropServices.ComTypes.TYPEKIND kind);

        //SetName
        void SetName(
            string name);

        //SetVersion
        void SetVersion(short major, short minor);

        //SetGuid
        void SetGuid(ref Guid theGuid);

        //SetDocString
        void SetDocString(
            string doc);

        //SetHelpFileName
        void SetHelpFileName(
            string helpFile);

        //SetHelpContext
        void SetHelpContext(int helpCtx);

        //SetLcid
        void SetLcid(int lcid);

        //SetLibFlags
        void SetLibFlags(uint flags);

        //SaveAllChanges
        void SaveAllChanges();

    } // UCOMICreateTypeLib
}
