/*
 * Runs two console tools as child processes under mono and checks their output, exit codes and the
 * files they write. Run launches the tool from the test's base directory, with a temp folder made
 * fresh for each test as its working directory, and returns everything the tool printed. Each test
 * puts its input files in that folder, calls Run one or more times, and deletes the folder
 * afterwards.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace LOGic.Tests
{
    /// <summary>ReadXMLfromFile (015) and RegasmX (035), started as programs under mono.</summary>
    public class ConsoleToolsTests
    {
        /// <summary>
        /// Returns the tool's whole standard output and sets code to its exit code. The args go
        /// after the quoted exe path unquoted and with no shell, so a pattern such as "*.dll"
        /// reaches the tool literally and the tool must expand it itself.
        /// </summary>
        static string Run(string exe, string args, string dir, out int code)
        {
            var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe) + "\" " + args)
                { WorkingDirectory = dir, UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardInput = true };
            // The ReadXMLfromFile test needs this so the tool's fixed Windows-style path resolves
            // to a folder under the working directory.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            var p = Process.Start(psi);
            // With stdin closed before reading, a tool that waits for a key gets end of input and
            // exits instead of blocking the test.
            p.StandardInput.Close();
            // Output is read to the end before waiting for exit, so the child can't block on a
            // full output pipe while the test waits for it.
            string o = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            code = p.ExitCode;
            return o;
        }

        [Fact]
        public void ReadXMLfromFileWritesTheFlatList()
        {
            // The tool's fixed path D:\VSProjects\... is, under MONO_IOMAP, a folder "D:" under the current directory.
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()), io = Path.Combine(dir, "D:", "VSProjects", "LANNONOR", "LOGic", "ImportIotaXML");
            Directory.CreateDirectory(io);
            // One groupInfo with reference EU-005, which must show up as a value element in
            // flatlist.xml next to it.
            File.WriteAllText(Path.Combine(io, "fulllist.xml"), "<iota><groupInfo><grpRef>EU-005</grpRef><grpName>GB</grpName><prefixes>G</prefixes><dxcc id='223'/><grpContent/><grpExcludes/></groupInfo></iota>");
            int code;
            Assert.Contains("Press a key", Run("ReadXMLfromFile.exe", "", dir, out code));
            Assert.Equal(0, code);
            Assert.Contains("<value>EU-005</value>", File.ReadAllText(Path.Combine(io, "flatlist.xml")));
            Directory.Delete(dir, true);
        }

        [Fact]
        public void RegasmXHelpAndWildcard()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "a.dll"), "not an assembly");
            File.WriteAllText(Path.Combine(dir, "b.dll"), "not an assembly");
            int code;
            Assert.Contains("Syntax: RegAsm", Run("RegasmX.exe", "/?", dir, out code));
            Assert.Equal(0, code);
            // Both matching files fail to load, one message each, and the exit code is 254; a
            // pattern matching no file gives 255 instead.
            string o = Run("RegasmX.exe", "*.dll", dir, out code);
            Assert.Contains("Unable to load assembly " + Path.Combine(dir, "a.dll"), o);
            Assert.Contains("Unable to load assembly " + Path.Combine(dir, "b.dll"), o);
            Assert.Equal(254, code);
            Assert.Contains("File(s) not found", Run("RegasmX.exe", "none*.dll", dir, out code));
            Assert.Equal(255, code);
            Directory.Delete(dir, true);
        }
    }
}
