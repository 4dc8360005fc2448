// Stand-in for the settings of the vendor serial library WSC32 (namespace wsc): where each COM
// number's device is and where DTR/RTS changes are traced. Read from the environment on each use,
// so a shell or a test sets them before a port is opened:
//   WSC_COM<n>=/path/to/device   (COM<n>, WSC port index n-1; a pty made by socat serves; unset:
//                                 /dev/ttyS<n-1>, Linux's name for COM<n>)
//   WSC_TRACE=/path/to/file      (DTR/RTS changes appended with a time stamp; unset: no trace)
using System;

namespace wsc
{
    public static class Settings
    {
        public static string DevicePath(int comNumber)
        {
            return Environment.GetEnvironmentVariable("WSC_COM" + comNumber) ?? "/dev/ttyS" + (comNumber - 1);
        }

        public static string TraceFile
        {
            get { return Environment.GetEnvironmentVariable("WSC_TRACE"); }
        }
    }
}
