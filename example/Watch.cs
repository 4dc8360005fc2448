using System;
using System.Threading;
using LANNONOR.NewRecordWatcher;

namespace Example
{
    static partial class Program
    {
        /// <summary>watch FILE [SECONDS]: prints each record appended to FILE until a key (or the time) ends it</summary>
        static void Cmd_watch(string[] a)
        {
            using (var w = new Watch())
            {
                w.DataReceived += (data, hwnd) => Console.WriteLine("DataReceived hwnd={0}: {1}", hwnd, data.Trim());
                Console.WriteLine("SetFile: " + w.SetFile(System.IO.Path.GetFullPath(a[0]), 1));
                if (a.Length > 1)
                    Thread.Sleep(TimeSpan.FromSeconds(double.Parse(a[1])));
                else
                {
                    Console.WriteLine("watching; press Enter to stop");
                    Console.ReadLine();
                }
            }
        }
    }
}
