using System;
using System.Linq;
using System.Reflection;

namespace Example
{
    /// <summary>
    /// Does the host program's part: one command a hosted part, each in its own file as a
    /// static method named after the command. Prints what the part's classes return and the
    /// events they raise.
    /// </summary>
    static partial class Program
    {
        [STAThread]
        static int Main(string[] args)
        {
            var commands = typeof(Program).GetMethods(BindingFlags.Static | BindingFlags.NonPublic)
                .Where(m => m.Name.StartsWith("Cmd_")).ToDictionary(m => m.Name.Substring(4).ToLowerInvariant());
            MethodInfo command;
            if (args.Length == 0 || !commands.TryGetValue(args[0].ToLowerInvariant(), out command))
            {
                Console.WriteLine("usage: Example <command> [args]; commands: " + string.Join(", ", commands.Keys.OrderBy(k => k)));
                return 2;
            }
            try
            {
                command.Invoke(null, new object[] { args.Skip(1).ToArray() });
                return 0;
            }
            catch (TargetInvocationException e)
            {
                Console.WriteLine("error: " + e.InnerException);
                return 1;
            }
        }
    }
}
